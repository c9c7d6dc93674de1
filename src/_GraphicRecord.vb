''' <summary>
''' The TIFF label and receipt of a response. Callers read them; only LabelRequester sets them.
''' </summary>
<Serializable()> Public Class _GraphicRecord

    Private m_bLabelImageHasBeenSet As Boolean
    Private m_oImage As System.Drawing.Image
    ''' <summary>
    ''' PrintLabel adds Receipt as a second page only when this flag is True, so the flag, not a
    ''' Nothing check on Receipt, decides whether a receipt prints.
    ''' </summary>
    Private m_bGraphicReceiptHasBeenSet As Boolean
    Private m_oReceipt As System.Drawing.Image

    ''' <summary>
    ''' The flags are kept apart from the images and have Friend setters, so code outside the
    ''' assembly can read them but not change them.
    ''' </summary>
    Public Property LabelImageHasBeenSet() As Boolean
        Get
            Return m_bLabelImageHasBeenSet
        End Get
        Friend Set(ByVal Value As Boolean)
            m_bLabelImageHasBeenSet = Value
        End Set
    End Property

    ''' <summary>
    ''' PrintLabel and the example program test Image for Nothing rather than reading
    ''' LabelImageHasBeenSet.
    ''' </summary>
    Public Property Image() As System.Drawing.Image
        Get
            Return m_oImage
        End Get
        Friend Set(ByVal Value As System.Drawing.Image)
            m_oImage = Value
        End Set
    End Property

    Public Property GraphicReceiptHasBeenSet() As Boolean
        Get
            Return m_bGraphicReceiptHasBeenSet
        End Get
        Friend Set(ByVal Value As Boolean)
            m_bGraphicReceiptHasBeenSet = Value
        End Set
    End Property

    Public Property Receipt() As System.Drawing.Image
        Get
            Return m_oReceipt
        End Get
        Friend Set(ByVal Value As System.Drawing.Image)
            m_oReceipt = Value
        End Set
    End Property

End Class
