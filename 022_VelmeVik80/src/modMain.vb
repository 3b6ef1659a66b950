Imports System.Runtime.Remoting.Channels.Http
Imports VTBase80.API_BROKERCONNECTIVITY.APIErrors
Imports VTBase80.modRemote
Imports VTBase80.DASMgr.MAP_ID

Module modMain

    ''' <summary>
    ''' Core engine that every menu handler calls without a null check, so it must be set before any
    ''' menu is used.
    ''' </summary>
    Public goConverted As VTBase80.IVTMDIMain

    Public goRemoteChannel As HttpChannel

    ''' <summary>
    ''' The VB6 scale modes that IVTMDIMainUI.ScaleX and ScaleY convert between.
    ''' </summary>
    Public Const vbTwips As Short = 1
    Public Const vbPixels As Short = 3


End Module
