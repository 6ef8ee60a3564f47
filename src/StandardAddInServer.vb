Imports Inventor
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports FeatureRename.FeatureRename.Module_Macros

<ProgId("FeatureRename.StandardAddInServer"), _
 Guid("cdac5705-ab71-4115-9847-126f99cff749")> _
Public Class StandardAddInServer
	Implements Inventor.ApplicationAddInServer

	' Inventor application object.
	Private m_inventorApplication As Inventor.Application

	Private WithEvents m_ModelingEvents As Inventor.ModelingEvents

#Region "ApplicationAddInServer Members"

	Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate

		' This method is called by Inventor when it loads the AddIn.
		' The AddInSiteObject provides access to the Inventor Application object.
		' The FirstTime flag indicates if the AddIn is loaded for
		' the first time.

		' Initialize AddIn members.
		m_inventorApplication = addInSiteObject.Application

		' Assigning the WithEvents field attaches both Handles handlers below. No renaming happens
		' before Activate runs.
		m_ModelingEvents = m_inventorApplication.ModelingEvents

	End Sub

	Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate

		' This method is called by Inventor when the AddIn is unloaded.
		' The AddIn will be unloaded either manually by the user or
		' when the Inventor session terminates


		' Release objects.
		' Clearing the WithEvents field detaches the handlers, which a released object refuses.
		Dim oModelingEvents As Inventor.ModelingEvents = m_ModelingEvents
		m_ModelingEvents = Nothing
		Marshal.ReleaseComObject(oModelingEvents)

		Marshal.ReleaseComObject(m_inventorApplication)
		m_inventorApplication = Nothing

		' Finalizers run here so the COM references released above are gone before Inventor
		' unloads the add-in.
		GC.WaitForPendingFinalizers()
		GC.Collect()
	End Sub

#Region "UNUSED"
	Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
		Get

			' This property is provided to allow the AddIn to expose an API 
			' of its own to other programs. Typically, this  would be done by
			' implementing the AddIn's API interface in a class and returning 
			' that class object through this property.

			Return Nothing

		End Get
	End Property

	Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand

		' Note:this method is now obsolete, you should use the 
		' ControlDefinition functionality for implementing commands.

	End Sub

#End Region
#End Region

#Region "Registration"
	<ComRegisterFunction()> _
	Public Shared Sub Register(ByVal t As Type)
		Dim clsidKey As RegistryKey = Nothing
		Dim classesRoot As RegistryKey = Registry.ClassesRoot
		Dim subKey As RegistryKey = Nothing

		Try
			clsidKey = classesRoot.CreateSubKey("CLSID\" & AddInGuid(t))
			clsidKey.SetValue(Nothing, "FeatureRename")

			' Unregister deletes this same category path, so both strings must stay identical.
			subKey = clsidKey.CreateSubKey("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
			subKey.Close()

			subKey = clsidKey.CreateSubKey("Settings")
			subKey.SetValue("AddInType", "Standard")
			subKey.SetValue("LoadOnStartUp", "1")
			subKey.SetValue("SupportedSoftwareVersionGreaterThan", "10..")
			subKey.SetValue("Version", 3)
			subKey.Close()

            subKey = clsidKey.CreateSubKey("Description")
            'Just change this text to your add-in's description
            subKey.SetValue(Nothing, "Feature Rename 1.4")

		Catch ex As Exception
			' Rethrown, so regasm reports the failure.
			Trace.Assert(False)
			Throw

		Finally
			If subKey IsNot Nothing Then
				subKey.Close()
			End If

			If clsidKey IsNot Nothing Then
				clsidKey.Close()
			End If

			If classesRoot IsNot Nothing Then
				classesRoot.Close()
			End If
		End Try
	End Sub

	<ComUnregisterFunction()> _
	Public Shared Sub Unregister(ByVal t As Type)
		Dim clsidKey As RegistryKey = Nothing
		Dim classesRoot As RegistryKey = Registry.ClassesRoot

		Try
			classesRoot = Registry.ClassesRoot
			' If the add-in was never registered, OpenSubKey returns Nothing. The next call then
			' throws, and the empty Catch leaves the registry untouched.
			clsidKey = classesRoot.OpenSubKey("CLSID\" & AddInGuid(t), True)

			clsidKey.SetValue(Nothing, "Feature Rename")

			clsidKey.DeleteSubKeyTree("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
			clsidKey.DeleteSubKeyTree("Settings")
			clsidKey.DeleteSubKeyTree("Description")

		Catch
		Finally
			If clsidKey IsNot Nothing Then
				clsidKey.Close()
			End If

			If classesRoot IsNot Nothing Then
				classesRoot.Close()
			End If
		End Try
	End Sub


	''' <summary>
	''' Returns the class Guid in braces, for example "{cdac5705-ab71-4115-9847-126f99cff749}". A
	''' type without a GuidAttribute makes the index throw, and that exception still leaves the
	''' property.
	''' </summary>
	Public Shared ReadOnly Property AddInGuid(ByVal t As Type) As String
		Get
			Dim guid As String = ""
			Try
				Dim customAttributes() As Object = t.GetCustomAttributes(GetType(GuidAttribute), False)
				Dim guidAttribute As GuidAttribute = CType(customAttributes(0), GuidAttribute)
				guid = "{" & guidAttribute.Value.ToString() & "}"

			Finally
				AddInGuid = guid
			End Try
		End Get
	End Property
#End Region

	Private Sub m_ModelingEvents_OnFeatureChange(ByVal DocumentObject As _Document, ByVal Feature As PartFeature, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum) Handles m_ModelingEvents.OnFeatureChange
		' Only the after timing renames, so the handler runs once per edit and only once the
		' feature exists.
		If BeforeOrAfter = EventTimingEnum.kAfter Then
			' Assemblies and drawings raise the same events but are left alone.
			If DocumentObject.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
				RenameFeatures(m_inventorApplication)
			End If
		End If
	End Sub

	Private Sub m_ModelingEvents_OnNewFeature(ByVal DocumentObject As _Document, ByVal Feature As PartFeature, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum) Handles m_ModelingEvents.OnNewFeature
		If BeforeOrAfter = EventTimingEnum.kAfter Then
			If DocumentObject.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
				RenameFeatures(m_inventorApplication)
			End If
		End If
	End Sub
End Class
