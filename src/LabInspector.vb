''' <summary>
''' Stores an inspector's name and ID with a certification list that starts empty and accepts
''' duplicates when appended.
''' </summary>
Public Class LabInspector

	Public Property Name As String

	Public Property ID As Integer

	Public Property Certifications As List(Of String)

	Sub New(name As String, id As Integer)
		Me.Name = name
		Me.ID = id
		Me.Certifications = New List(Of String)
	End Sub


	Public Sub AddCertification(certification As String)

		Me.Certifications.Add(certification)

	End Sub

End Class
