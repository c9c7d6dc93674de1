''' <summary>
''' The state of one label request as LabelRequester passes it from step to step. SB holds the
''' service address followed by the request XML, and XMLResponse the reply, empty until one is
''' loaded.
''' </summary>
Friend Class TransactionState

    Friend TransactionErrorMessage As String = ""
    Friend IsError As Boolean = False
    Friend SB As New System.Text.StringBuilder
    Friend XMLResponse As New System.Xml.XmlDocument

End Class
