Namespace Callbacks
''' <summary>
''' The pictures of the tie dialog, read from the images embedded beside this module. Both are blank
''' placeholder images.
''' </summary>
Friend Module Resources
    Friend ReadOnly Property frmTemplate As Bitmap
        Get
            Return LoadImage("frmTemplate")
        End Get
    End Property

    Friend ReadOnly Property InsertTieCallout As Bitmap
        Get
            Return LoadImage("InsertTieCallout")
        End Get
    End Property

    Private Function LoadImage(ByVal name As String) As Bitmap
        Return New Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Callbacks." & name & ".png"))
    End Function
End Module
End Namespace
