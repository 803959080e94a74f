' Stand-in for the maker's add-in engine (ElnetoInterfaceEngine): the host that loads the add-in hands
' in this interface; only the member the add-in reads is declared. The example implements it.
Namespace ElnetoInterfaceEngine
    Public Interface IEngineAPI
        ''' <summary>The Outlook application that the engine runs in.</summary>
        ReadOnly Property olApp As Microsoft.Office.Interop.Outlook.Application
    End Interface
End Namespace
