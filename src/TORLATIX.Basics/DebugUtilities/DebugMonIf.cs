/*
 * Sends debug text and control commands to a separate monitor process through a Windows mailslot.
 * Each public sender builds a small byte message whose first byte is a MLDebugMonitorCommands
 * value and hands it to SendData. SendData opens the output handle on demand and makes at most two
 * write attempts, reconnecting after each failure. All state lives in static handles and in the
 * slot and domain names, shared by every caller. Close, reached through Dispose, releases both
 * handles. The receive side (Create_Mailslot, ReadData, CheckMailslot) reads from an input slot
 * opened under the same name.
 */
namespace TORLATIX.DebugUtilities
{
  using System;
  using System.Text;
  using System.Runtime.InteropServices;
  using System.Windows.Forms;

  class DebugMonIf
  {
    #region CONSTANTS

    private const string c_MailSlotDataToOSDName = "MLMailSlotDataToDebug";

    #endregion


    #region ENUMS

    /// <summary>
    /// Each value goes into the first byte of a message, so reordering the members changes the
    /// codes the monitor receives.
    /// </summary>
    private enum MLDebugMonitorCommands
    {
      e_MLDMSetText,
      e_MLDMCls,
      e_MLDMSetWatchValue,
      e_MLDMOpenLogFile,
      e_MLDMCloseLogFile,
      e_MLDMWinMinimize,
      e_MLDMWinRestore,
      e_MLDMExit
    }

    #endregion


    #region MEMBERS

    /// <summary>
    /// -1 is INVALID_HANDLE_VALUE, the failure result of CreateMailslot and CreateFile, and marks a
    /// handle as not open.
    /// </summary>
    private static IntPtr hInputSlot = (IntPtr)(-1);
    private static IntPtr hOutputSlot = (IntPtr)(-1);

    /// <summary>
    /// Slot and server names last used; SendData reconnects with them, and an empty domain means
    /// the local machine.
    /// </summary>
    private static string m_SlotName = c_MailSlotDataToOSDName;
    private static string m_DomainName = "";

    #endregion


    #region CONSTRUCTORS

    /// <summary>
    /// No instance is made: every member is static.
    /// </summary>
    private DebugMonIf()
    {
    }

   ~DebugMonIf()
    {
      Close();
    }

    #endregion


    #region METHODS

    private static bool IsSenderReady
    {
      get
      {
        return ( hOutputSlot != (IntPtr)(-1) );
      }
    }

    private static bool IsReceiverReady
    {
      get
      {
        return ( hInputSlot != (IntPtr)(-1) );
      }
    }

    public static void Dispose()
    {
      Close();
    }


    public static int SendText( string toSend, uint Indent )
    {
      // Layout: byte 0 is the command, byte 1 is zero, byte 2 holds the low 8 bits of Indent and
      // byte 3 is zero, followed by the text in Encoding.Default; e.g. "Hi" with Indent 300 gives
      // 00 00 2C 00 48 69.
      uint buffersize = (uint)(Encoding.Default.GetByteCount(toSend));
      byte[] data = new byte[buffersize + 4];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMSetText);
      data[1] = 0;
      data[2] = (byte)(Indent & 0xFF);
      data[3] = 0;

      Encoding.Default.GetBytes( toSend, 0, toSend.Length, data, 4 );

      return SendData( data );
    }

    public static int WriteWatchValue( int ValueNo, string toSend )
    {
      // Three-byte header of command, zero and the low 8 bits of ValueNo, so watch numbers above
      // 255 wrap; the text starts at offset 3.
      uint buffersize = (uint)(Encoding.Default.GetByteCount(toSend));
      byte[] data = new byte[buffersize + 3];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMSetWatchValue);
      data[1] = 0;
      data[2] = (byte)(ValueNo & 0xFF);

      Encoding.Default.GetBytes( toSend, 0, toSend.Length, data, 3 );

      return SendData( data );
    }

    public static int CLS()
    {
      // Header-only commands are two bytes: the command code and a zero.
      byte[] data = new byte[2];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMCls);
      data[1] = 0;

      return SendData( data );
    }

    public static int WinMinimize()
    {
      byte[] data = new byte[2];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMWinMinimize);
      data[1] = 0;

      return SendData( data );
    }

    public static int WinRestore()
    {
      byte[] data = new byte[2];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMWinRestore);
      data[1] = 0;

      return SendData( data );
    }

    public static int Exit()
    {
      byte[] data = new byte[2];

      data[0] = (byte)(MLDebugMonitorCommands.e_MLDMExit);
      data[1] = 0;

      return SendData( data );
    }
    #endregion


    #region PRIVATE METHODS

    /// <summary>
    /// Handles are closed and reset to -1, so a later send reconnects.
    /// </summary>
    private static void Close()
    {
      if( hInputSlot != (IntPtr)(-1) )
      {
        Win32Com.CloseHandle( hInputSlot );
        hInputSlot = (IntPtr)(-1);
      }

      if( hOutputSlot != (IntPtr)(-1) )
      {
        Win32Com.CloseHandle( hOutputSlot );
        hOutputSlot = (IntPtr)(-1);
      }
    }

    private static int Create_Mailslot( string MailslotName )
    {
      // Opens the local receive slot \\.\mailslot\ plus the name, passing zero for the remaining
      // arguments; returns 0 on success or the captured Win32 error code.
      string strSlot;

      // cleanup if something was wrong before
      if( hInputSlot != (IntPtr)(-1) )
      {
        Win32Com.CloseHandle( hInputSlot );
        hInputSlot = (IntPtr)(-1);
      }

      // create a slot
      strSlot = @"\\.\mailslot\" + MailslotName;
      m_SlotName = MailslotName;
      hInputSlot = Win32Com.CreateMailslot( strSlot, 0, 0, 0 );
      int retVal = Marshal.GetLastWin32Error();

      if( hInputSlot == (IntPtr)(-1) )
      {   // failure
        return retVal;
      }
      else
      {   // success
        return 0;
      }
    }

    private static int Connect_Mailslot( string MailslotName, string DomainOrServerName )
    {
      // Targets \\server\mailslot\name when a domain or server is given, or \\.\mailslot\name
      // locally, and opens it for writing with OPEN_EXISTING, so this fails until the monitor has
      // created the slot.
      string strSlot;

      // cleanup if something was wrong before
      if( hOutputSlot != (IntPtr)(-1) )
      {
        Win32Com.CloseHandle( hOutputSlot );
        hOutputSlot = (IntPtr)(-1);
      }

      if( DomainOrServerName.Length != 0 )
      {
        strSlot = @"\\" + DomainOrServerName + @"\mailslot\" + MailslotName;
      }
      else
      {
        strSlot = @"\\.\mailslot\" + MailslotName;
      }

      // open a slot
      m_SlotName = MailslotName;
      m_DomainName = DomainOrServerName;

      hOutputSlot = Win32Com.CreateFile(strSlot, Win32Com.MSSlotConst.GENERIC_WRITE,
                                        Win32Com.MSSlotConst.FILE_SHARE_READ | 
                                        Win32Com.MSSlotConst.FILE_SHARE_WRITE,
                                        (IntPtr)Win32Com.MSSlotConst.NULL,
                                        Win32Com.MSSlotConst.OPEN_EXISTING, 
                                        Win32Com.MSSlotConst.FILE_ATTRIBUTE_NORMAL,
                                        (IntPtr)Win32Com.MSSlotConst.NULL);
      int retVal = Marshal.GetLastWin32Error();

      if( hOutputSlot == (IntPtr)(-1) )
      {   // failure
        return retVal;
      }
      else
      {   // success
        return 0;
      }
    }

    private static int SendData( byte[] Data )
    {
      // Returns 0 once a write succeeds, or otherwise the Win32 error from the last failed
      // attempt; reconnecting after a failure lets a monitor that was restarted since the previous
      // send be reached again.
      int retVal;
      bool funcRetVal;
      int nRetry = 2;
      uint NumberOfBytesWritten;

      do
      {
        // (re)connect to output slot
        if( hOutputSlot == (IntPtr)(-1) )
        {
          Connect_Mailslot( m_SlotName, m_DomainName );
        }

        funcRetVal = Win32Com.WriteFile( hOutputSlot, Data, (uint)Data.GetLength( 0 ), out NumberOfBytesWritten,
                                         (IntPtr)Win32Com.MSSlotConst.NULL );

        retVal = Marshal.GetLastWin32Error();

        if( funcRetVal )
        {
          retVal = 0;
          break;
        }
        else
        {
          retVal = Marshal.GetLastWin32Error();
          Connect_Mailslot( m_SlotName, m_DomainName );
        }

        // nRetry starts at 2, so at most two writes are tried.
        if( --nRetry == 0 ) break;
      }
      while( true );


      return retVal;
    }

    /// <summary>
    /// Opens the input slot on first use, then reads one message into Data only if CheckMailslot
    /// reports any; with an empty queue it returns 0 and sets NumberOfBytesRead to 0.
    /// </summary>
    private static int ReadData( byte[] Data, uint DataSize, ref uint NumberOfBytesRead )
    {
      // create input slot, if not done before
      if( hInputSlot == (IntPtr)(-1) )
      {
        Create_Mailslot( m_SlotName );
      }

      // read data from the mailslot
      int funcRetVal = CheckMailslot( out uint MessageCount, out uint NextMessageSize );

      if( funcRetVal != 0 )
      {   // failure
        NumberOfBytesRead = 0;
        return funcRetVal;
      }

      if( MessageCount != 0 )
      {
        if( DataSize < 0 )
        {
          Data = new byte[NextMessageSize];
          DataSize = NextMessageSize;
        }

        bool retVal = Win32Com.ReadFile( hInputSlot, Data, DataSize, out NumberOfBytesRead,
                                         (IntPtr)Win32Com.MSSlotConst.NULL );

        int dwErrorCode = Marshal.GetLastWin32Error();

        if( !retVal )
        {   // read error
          NumberOfBytesRead = 0;
          return dwErrorCode;
        }
        //else success with data read
      }
      else
      {   // no data in queue
        NumberOfBytesRead = 0;
      }


      // success
      return 0;
    }

    /// <summary>
    /// Returns -1 when the input slot is not open, the GetMailslotInfo error code when that call
    /// fails, and 0 otherwise, with MessageCount holding the number of queued messages.
    /// </summary>
    private static int CheckMailslot( out uint MessageCount, out uint NextMessageSize )
    {
      if( hInputSlot == (IntPtr)(-1) )
      {   // error slot is not created
        MessageCount = 0;
        NextMessageSize = 0;
        return -1;
      }

      uint MaxMessageSize, ReadTimeout;

      // Gets information about a mailslot.
      bool retVal =
      Win32Com.GetMailslotInfo( hInputSlot,  // mailslot handle
                               out MaxMessageSize,   // maximum message size
                               out NextMessageSize,          // size of next message
                               out MessageCount,    // number of messages
                               out ReadTimeout );             // read time-out

      int dwErrorCode = Marshal.GetLastWin32Error();

      // error check
      if( !retVal )
      {   // an error occurred
        MessageCount = 0;
        return dwErrorCode;
      }

      return 0;
    }

    #endregion
  }
}
