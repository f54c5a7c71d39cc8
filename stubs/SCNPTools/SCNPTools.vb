' Stand-in for the licence client library (the user licence management service), which is not
' here: only the members AlmeVo calls that HaspCode does not hold, written from those callers.
' No service runs here, so it grants nothing: no licence, no key, no local licence.
Namespace ClientDll

    Public Module ScnpClient

        ''' <summary>
        ''' True when the licence service holds the licence. No service runs here, so the licence is
        ''' asked of the HASP key (HaspCode) instead.
        ''' </summary>
        Public ReadOnly Property ScnpFlag As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The service's code for the last licence request (-101, -52 …); 0: none was made.
        ''' </summary>
        Public ReadOnly Property GetLicenseRetCode As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The service's answer to the registration: -1 goes on to the licence check, 2 asks for its
        ''' user licence management tool to be installed. Only a test's own call sets it.
        ''' </summary>
        Public SetAppInfoRetCode As Integer = -1

    End Module

End Namespace

Namespace SCNPTools

    Public Class Func

        ''' <summary>
        ''' Whether this computer holds a local licence for the application and version
        ''' (major*100+minor). The service keeps none here.
        ''' </summary>
        Public Shared Function LocalLicenseCheck(ByVal AppID As UShort, ByVal Version As Short) As Boolean
            Return False
        End Function

    End Class

End Namespace
