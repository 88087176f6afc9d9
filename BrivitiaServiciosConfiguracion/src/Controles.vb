Namespace Global.Controles
    ''' <summary>
    ''' El ComboBox de los controles de la casa; aqui basta el de Windows Forms.
    ''' </summary>
    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
    End Class
End Namespace
