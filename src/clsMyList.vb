' Pairs a display name with an ID string for use as a list item. ToString returns the name, so a
' list control shows the name while ItemData carries the ID.
Option Strict Off
Option Explicit On

Public Class clsMyList

    Private sName As String
    Private iID As String

    Public Sub New()
        sName = ""
        ' With Option Strict Off the 0 becomes text, so ItemData reads "0" on a default instance.
        iID = 0
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As String)
        sName = Name
        iID = ID
    End Sub

    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal oNameValue As String)
            sName = oNameValue
        End Set
    End Property

    Public Property ItemData() As String
        Get
            ItemData = iID
        End Get
        Set(ByVal oIDValue As String)
            iID = oIDValue
        End Set
    End Property
    Public Overrides Function ToString() As String
        ToString = sName
    End Function
End Class
