namespace TORLATIX.Base.MH.CS
{
	using System.Diagnostics;

	/// <summary>
	/// Measures elapsed time in milliseconds.
	/// </summary>
	public class clsPrecisionTimer
	{
		private Stopwatch m_watch = new Stopwatch();

		public void StartTimer()
		{
			m_watch.Reset();
			m_watch.Start();
		}

		public double StopTimerAndGetMilisec()
		{
			m_watch.Stop();
			return m_watch.Elapsed.TotalMilliseconds;
		}
	}
}
