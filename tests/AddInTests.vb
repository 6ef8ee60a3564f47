Imports Inventor
Imports Microsoft.Win32
Imports FeatureRename.FeatureRename
Imports Xunit

''' <summary>
''' Drives StandardAddInServer as Inventor and regasm do, on the stand-in.
''' </summary>
Public Class AddInTests

	''' <summary>
	''' Register writes this key under HKEY_CLASSES_ROOT for the add-in's GUID, the same GUID that
	''' AddInGuidNeedsAGuidAttribute expects.
	''' </summary>
	Private Const ClsidKey As String = "CLSID\{cdac5705-ab71-4115-9847-126f99cff749}"
	Private Const CategoryKey As String = "Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}"

	<Fact>
	Public Sub RegisterWritesTheKeysThatUnregisterTakesAway()
		StandardAddInServer.Register(GetType(StandardAddInServer))
		Dim oKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey)
		Assert.Equal("FeatureRename", oKey.GetValue(Nothing))
		Assert.NotNull(oKey.OpenSubKey(CategoryKey))
		Assert.Equal("1", oKey.OpenSubKey("Settings").GetValue("LoadOnStartUp"))
		Assert.Equal("Feature Rename 1.4", oKey.OpenSubKey("Description").GetValue(Nothing))

		StandardAddInServer.Unregister(GetType(StandardAddInServer))
		' The CLSID key itself is still there after Unregister, since only its subkeys are
		' asserted to be gone.
		oKey = Registry.ClassesRoot.OpenSubKey(ClsidKey)
		Assert.Null(oKey.OpenSubKey(CategoryKey))
		Assert.Null(oKey.OpenSubKey("Settings"))
		Assert.Null(oKey.OpenSubKey("Description"))
		' Now unregistered, a second Unregister finds nothing to delete and throws nothing.
		StandardAddInServer.Unregister(GetType(StandardAddInServer))
	End Sub

	<Fact>
	Public Sub AddInGuidNeedsAGuidAttribute()
		Assert.Equal("{cdac5705-ab71-4115-9847-126f99cff749}", StandardAddInServer.AddInGuid(GetType(StandardAddInServer)))
		' A type without a Guid attribute makes AddInGuid throw IndexOutOfRangeException instead
		' of returning a value.
		Assert.Throws(Of IndexOutOfRangeException)(Function() StandardAddInServer.AddInGuid(GetType(AddInTests)))
	End Sub

	<Fact>
	Public Sub FeaturesOfAPartAreRenamedUntilTheAddInIsUnloaded()
		Dim oApp As New Inventor.Application
		Dim oPart As New PartDocument
		oApp.ActiveDocument = oPart
		Dim oAddIn As New StandardAddInServer
		oAddIn.Activate(New ApplicationAddInSite With {.Application = oApp}, True)

		Dim oFirst As PartFeature = oApp.AddFeature(ObjectTypeEnum.kExtrudeFeatureObject, "10 mm")
		oApp.AddFeature(ObjectTypeEnum.kHoleFeatureObject, "6 mm", "20 mm")
		' The first extrude already holds "Extrude 10 mm", so the second takes the first free
		' suffix, " (2)".
		Assert.Equal("Extrude 10 mm (2)", oApp.AddFeature(ObjectTypeEnum.kExtrudeFeatureObject, "10 mm").Name)
		oApp.EditFeature(oFirst, "25 mm")
		' After the edit frees "Extrude 10 mm", the third feature drops its " (2)", so the change
		' event renames the other features as well.
		Assert.Equal({"Extrude 25 mm", "Hole 6 mm 20 mm", "Extrude 10 mm"}, oPart.ComponentDefinition.Features.Select(Function(f) f.Name))

		' An assembly raises the same events, but its features keep their default names.
		oApp.ActiveDocument = New _Document With {.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject}
		' Four features have been added through this Application, so this one keeps its default
		' name, Feature4.
		Assert.Equal("Feature4", oApp.AddFeature(ObjectTypeEnum.kFilletFeatureObject, "2 mm").Name)

		oAddIn.Deactivate()
		oApp.ActiveDocument = oPart
		' After Deactivate, a new part feature keeps Feature5, so no handler still renames it.
		Assert.Equal("Feature5", oApp.AddFeature(ObjectTypeEnum.kChamferFeatureObject, "1 mm").Name)
	End Sub

End Class
