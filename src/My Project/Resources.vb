Namespace My.Resources

    ''' <summary>
    ''' The buttons' art is missing, so both images are blank placeholders.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property image276 As System.Drawing.Bitmap = New System.Drawing.Bitmap(32, 32)
        Friend ReadOnly Property image1 As System.Drawing.Bitmap = New System.Drawing.Bitmap(32, 32)
    End Module

End Namespace
