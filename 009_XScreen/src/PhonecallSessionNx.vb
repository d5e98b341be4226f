''' <summary>
''' A call on an Nx line. It starts not established; CallProviderNx establishes it once the line
''' leaves the ringing state. A ringing call is a received one. Its call record is made in the Call
''' table at once, filled from the caller's last call.
''' </summary>
<Serializable()>
Public Class PhonecallSessionNx
    Inherits PhonecallSession

    Public Sub New(ByVal ringing As Boolean, ByVal cli As String, ByVal service As NxService, ByVal lineNumber As Integer)
        MyBase.New(Now, ringing, False, cli, service.ProfileName, lineNumber)
        Dim last As New PhonecallRecord(Guid.Empty)
        If PreviousCallData IsNot Nothing Then last = New PhonecallRecord(PreviousCallData)
        SetPhonecall(New PhonecallRecord(Data.Call.CreateCallRecord(Now, GetCLI, ringing, last.Name, last.Location, last.Point, last.Category, last.PostalAddress, Data.CoreDataProvider.DataGroup, service.ProfileName, last.Gender, last.AgeRating, last.Rating)) With
                     {.Number = GetCLI, .Inbound = ringing, .Name = last.Name, .Location = last.Location, .Point = last.Point, .Category = last.Category, .PostalAddress = last.PostalAddress, .Gender = last.Gender, .AgeRating = last.AgeRating, .Rating = last.Rating, .AlertLevel = last.AlertLevel})
    End Sub

    ''' <summary>The audio does not pass through XScreen, so there is no jitter to report.</summary>
    Protected Overrides ReadOnly Property ProviderJitter As TimeSpan
        Get
            Return TimeSpan.Zero
        End Get
    End Property

End Class
