' The wsInvoke client under the name 005's code uses (iMESOnlineControlChart.wsInvoke.wsInvoke): 015's generated one
' (015_obraNix/src/wsInvoke/Reference.vb), whose default address is 015's setting obraNix_wsInvoke_wsInvoke.
Namespace wsInvoke

    Public Class wsInvoke
        Inherits obraNix.wsInvoke.wsInvoke
    End Class

End Namespace
