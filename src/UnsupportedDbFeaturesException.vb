' Exception for a server type, provider type or other feature that the code does not support. The
' overloads taking a DbServerType or DbProviderType build an "Unknown ... type:" message from the
' enum name. The protected constructor restores an instance during deserialization.
Option Strict On
Option Explicit On
Option Infer Off

' Exception for unsupported switches on current platform
<Serializable()>
Public Class UnsupportedDbFeaturesException
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Sub New(ByVal serverType As DbServerType)
        MyBase.New("Unknown server type: " & serverType.ToString())
    End Sub

    Public Sub New(providerType As DbProviderType)
        MyBase.New("Unknown provider type: " & providerType.ToString())
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
