Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Recursos incrustados en el ensamblado.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        '''<summary>
        '''  El archivo client_secrets.json del proyecto de Google APIs (ver README).
        '''</summary>
        Friend ReadOnly Property client_secrets() As Byte()
            Get
                Using s = GetType(Resources).Assembly.GetManifestResourceStream("BelraRia.client_secrets.json"), ms As New Global.System.IO.MemoryStream()
                    s.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Get
        End Property
    End Module
End Namespace
