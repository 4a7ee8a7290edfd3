Partial Public Class Connect

    ''' <summary>
    ''' Keeps Word's application object, follows its document events once, and adds the Editor
    ''' button to the menu bar.
    ''' </summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Helper.WriteLog("OnConnection started.")
        applicationObject = application
        Helper.wordApp = applicationObject
        addInInstance = addInInst
        If IsInit = False Then
            AddHandler applicationObject.DocumentOpen, AddressOf DocOpen
            AddHandler applicationObject.DocumentBeforeClose, AddressOf DocumentClose
            IsInit = True
        End If
        AddButton()
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Helper.WriteLog("OnDisconnection.")
    End Sub

End Class
