namespace JDCompPort {
    
    /// <summary>
    /// Joins each event of IJDComponentEvents_Event to its add_ and remove_ method.
    /// </summary>
    internal sealed partial class IJDComponentEvents_EventProvider {
        event IJDComponentEvents_OnReadEventHandler IJDComponentEvents_Event.OnRead {
            add { add_OnRead(value); }
            remove { remove_OnRead(value); }
        }
        event IJDComponentEvents_OnOpenEventHandler IJDComponentEvents_Event.OnOpen {
            add { add_OnOpen(value); }
            remove { remove_OnOpen(value); }
        }
        event IJDComponentEvents_OnCloseEventHandler IJDComponentEvents_Event.OnClose {
            add { add_OnClose(value); }
            remove { remove_OnClose(value); }
        }
        event IJDComponentEvents_OnWaveInEventHandler IJDComponentEvents_Event.OnWaveIn {
            add { add_OnWaveIn(value); }
            remove { remove_OnWaveIn(value); }
        }
        event IJDComponentEvents_OnKeyPressEventHandler IJDComponentEvents_Event.OnKeyPress {
            add { add_OnKeyPress(value); }
            remove { remove_OnKeyPress(value); }
        }
    }
}
