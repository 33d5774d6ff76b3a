/*
 * Holds a native module-config pointer and a disposal flag for a disposable control.
 */
namespace Garleza
{
	using System;

	public partial class AXPlayerControl : IDisposable
	{
		private unsafe IModuleConfig* m_pControl;
		private bool bDisposed;
	}
}
