Imports Inventor
Imports Microsoft.Win32
Imports FeatureRename.FeatureRename

''' <summary>
''' Does what regasm and Inventor do with the add-in, on the stand-in.
''' </summary>
Module Program

	Sub Main(ByVal args() As String)
		StandardAddInServer.Register(GetType(StandardAddInServer))
		' Register writes this Settings key under the add-in's CLSID; it decides whether the
		' add-in is activated and is looked up again after Unregister to confirm removal.
		Dim sSettings As String = "CLSID\" & StandardAddInServer.AddInGuid(GetType(StandardAddInServer)) & "\Settings"

		Dim oApp As New Inventor.Application
		Dim oPart As New PartDocument
		oApp.ActiveDocument = oPart
		Dim oAddIn As StandardAddInServer = Nothing
		If Registry.ClassesRoot.OpenSubKey(sSettings).GetValue("LoadOnStartUp") = "1" Then
			oAddIn = New StandardAddInServer
			oAddIn.Activate(New ApplicationAddInSite With {.Application = oApp}, True)
		End If

		' KIND=EXPRESSION;... adds a feature; N=EXPRESSION;... edits feature N, counting from 1.
		For Each sArg As String In args
			' For "Hole=6 mm;20 mm", sStep is {"Hole", "6 mm;20 mm"} and sExpressions becomes {"6
			' mm", "20 mm"}.
			Dim sStep() As String = sArg.Split("="c)
			Dim sExpressions() As String = sStep(1).Split(";"c)
			If IsNumeric(sStep(0)) Then
				oApp.EditFeature(oPart.ComponentDefinition.Features(CInt(sStep(0)) - 1), sExpressions)
			Else
				' The kind is wrapped into an enum member name, so "Hole" parses as
				' kHoleFeatureObject; a kind with no matching member makes Enum.Parse throw.
				oApp.AddFeature([Enum].Parse(GetType(ObjectTypeEnum), "k" & sStep(0) & "FeatureObject"), sExpressions)
			End If
		Next
		For Each oFeature As PartFeature In oPart.ComponentDefinition.Features
			Console.WriteLine(oFeature.Name)
		Next

		' Only an add-in that was activated above is deactivated.
		If oAddIn IsNot Nothing Then oAddIn.Deactivate()
		StandardAddInServer.Unregister(GetType(StandardAddInServer))
		Console.WriteLine(If(Registry.ClassesRoot.OpenSubKey(sSettings) Is Nothing, "Add-in unregistered", "Add-in still registered"))
	End Sub

End Module
