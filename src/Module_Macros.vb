Imports Inventor

Module Module_Macros

	''' <summary>
	''' Names each feature of the active part after its kind and its parameters, such as
	''' "Hole 6 mm 20 mm"; a name that another feature holds gets the first free " (2)", " (3)"...
	''' </summary>
	Public Sub RenameFeatures(ByVal oApp As Inventor.Application)
		Dim oDoc As PartDocument = oApp.ActiveDocument
		For Each oFeature As PartFeature In oDoc.ComponentDefinition.Features
			' kExtrudeFeatureObject gives "Extrude".
			Dim sName As String = oFeature.Type.ToString()
			sName = sName.Substring(1, sName.Length - 1 - "FeatureObject".Length)
			For Each oParameter As Parameter In oFeature.Parameters
				sName &= " " & oParameter.Expression
			Next

			' Inventor throws ArgumentException for a name that another feature holds.
			Dim i As Integer = 1
			Do
				Try
					oFeature.Name = If(i = 1, sName, sName & " (" & i & ")")
					Exit Do
				Catch ex As ArgumentException
					i += 1
				End Try
			Loop
		Next
	End Sub

End Module
