''' <summary>
''' The PDF label and receipt of a response. Callers read them; only LabelRequester sets them.
''' </summary>
<Serializable()> Public Class _PDFRecord

    Private m_bLabelImageHasBeenSet As Boolean
    ''' <summary>
    ''' The PDF is kept as raw bytes, not an Image; PrintLabel reads only the graphic record, so
    ''' nothing here prints a PDF label.
    ''' </summary>
    Private m_bytPDF As Byte()
    Private m_bPDFReceiptHasBeenSet As Boolean
    Private m_bytPDFReceipt As Byte()

    Public Property LabelImageHasBeenSet() As Boolean
        Get
            Return m_bLabelImageHasBeenSet
        End Get
        Friend Set(ByVal Value As Boolean)
            m_bLabelImageHasBeenSet = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself, so changing its elements changes the record's
    ''' PDF even though the setter is Friend.
    ''' </summary>
    Public Property PDF() As Byte()
        Get
            Return m_bytPDF
        End Get
        Friend Set(ByVal Value As Byte())
            m_bytPDF = Value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with PDFReceipt the way GraphicReceiptHasBeenSet pairs with Receipt in _GraphicRecord.
    ''' </summary>
    Public Property PDFReceiptHasBeenSet() As Boolean
        Get
            Return m_bPDFReceiptHasBeenSet
        End Get
        Friend Set(ByVal Value As Boolean)
            m_bPDFReceiptHasBeenSet = Value
        End Set
    End Property

    Public Property PDFReceipt() As Byte()
        Get
            Return m_bytPDFReceipt
        End Get
        Friend Set(ByVal Value As Byte())
            m_bytPDFReceipt = Value
        End Set
    End Property

End Class
