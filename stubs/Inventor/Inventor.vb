' Stand-in for Autodesk Inventor and its interop assembly, not Inventor's code: the types and members
' that the add-in uses, and a plain modeller that raises the modelling events as Inventor does.

Public Interface ApplicationAddInServer
	Sub Activate(ByVal AddInSiteObject As ApplicationAddInSite, ByVal FirstTime As Boolean)
	Sub Deactivate()
	ReadOnly Property Automation() As Object
	Sub ExecuteCommand(ByVal CommandID As Integer)
End Interface

Public Class ApplicationAddInSite
	Public Property Application() As Application
End Class

''' <summary>
''' Makes Application and ModelingEvents COM objects to Mono, so Marshal.ReleaseComObject takes them.
''' </summary>
<ComImport(), Guid("5b1f3c2e-8d4a-4e6f-9a7b-0c1d2e3f4a5b")> _
Public Class ComObject
End Class

Public Class Application
	Inherits ComObject

	Private m_FeatureCount As Integer

	Shared Sub New()
		ExtensibleClassFactory.RegisterObjectCreationCallback(Function(aggregator) Marshal.GetIUnknownForObject(New Object()))
	End Sub

	Public ReadOnly Property ModelingEvents() As New ModelingEvents

	Public Property ActiveDocument() As _Document

	''' <summary>
	''' Adds a feature to the active document, which joins it only when that is a part.
	''' </summary>
	Public Function AddFeature(ByVal Type As ObjectTypeEnum, ByVal ParamArray Expressions() As String) As PartFeature
		Dim oDoc As _Document = ActiveDocument
		ModelingEvents.Raise(True, oDoc, Nothing, EventTimingEnum.kBefore)
		m_FeatureCount += 1
		Dim oFeature As New PartFeature With {.Type = Type, .Name = "Feature" & m_FeatureCount}
		For Each sExpression As String In Expressions
			oFeature.Parameters.Add(New Parameter With {.Expression = sExpression})
		Next
		If TypeOf oDoc Is PartDocument Then
			oFeature.Part = CType(oDoc, PartDocument).ComponentDefinition.Features
			oFeature.Part.Add(oFeature)
		End If
		ModelingEvents.Raise(True, oDoc, oFeature, EventTimingEnum.kAfter)
		Return oFeature
	End Function

	''' <summary>
	''' Sets the feature's parameter expressions, in order.
	''' </summary>
	Public Sub EditFeature(ByVal Feature As PartFeature, ByVal ParamArray Expressions() As String)
		ModelingEvents.Raise(False, ActiveDocument, Feature, EventTimingEnum.kBefore)
		For i As Integer = 0 To Expressions.Length - 1
			Feature.Parameters(i).Expression = Expressions(i)
		Next
		ModelingEvents.Raise(False, ActiveDocument, Feature, EventTimingEnum.kAfter)
	End Sub
End Class

Public Class ModelingEvents
	Inherits ComObject

	Shared Sub New()
		ExtensibleClassFactory.RegisterObjectCreationCallback(Function(aggregator) Marshal.GetIUnknownForObject(New Object()))
	End Sub

	Public Event OnNewFeature(ByVal DocumentObject As _Document, ByVal Feature As PartFeature, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
	Public Event OnFeatureChange(ByVal DocumentObject As _Document, ByVal Feature As PartFeature, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

	Friend Sub Raise(ByVal NewFeature As Boolean, ByVal DocumentObject As _Document, ByVal Feature As PartFeature, ByVal BeforeOrAfter As EventTimingEnum)
		Dim code As HandlingCodeEnum
		If NewFeature Then
			RaiseEvent OnNewFeature(DocumentObject, Feature, BeforeOrAfter, New NameValueMap, code)
		Else
			RaiseEvent OnFeatureChange(DocumentObject, Feature, BeforeOrAfter, New NameValueMap, code)
		End If
	End Sub
End Class

Public Class _Document
	Public Property DocumentType() As DocumentTypeEnum
End Class

Public Class PartDocument
	Inherits _Document

	Public Sub New()
		DocumentType = DocumentTypeEnum.kPartDocumentObject
	End Sub

	Public ReadOnly Property ComponentDefinition() As New PartComponentDefinition
End Class

Public Class PartComponentDefinition
	Public ReadOnly Property Features() As New List(Of PartFeature)
End Class

Public Class PartFeature
	Private m_Name As String

	' The features of the part that holds this one; Nothing outside a part.
	Friend Part As List(Of PartFeature)

	Public Property Type() As ObjectTypeEnum

	Public ReadOnly Property Parameters() As New List(Of Parameter)

	Public Property Name() As String
		Get
			Return m_Name
		End Get
		Set(ByVal Value As String)
			' Inventor refuses a name that another feature of the part holds.
			If Part IsNot Nothing AndAlso Part.Exists(Function(f) f IsNot Me AndAlso f.Name = Value) Then
				Throw New ArgumentException("Name in use: " & Value)
			End If
			m_Name = Value
		End Set
	End Property
End Class

Public Class Parameter
	Public Property Expression() As String
End Class

Public Class NameValueMap
End Class

Public Enum DocumentTypeEnum
	kPartDocumentObject
	kAssemblyDocumentObject
End Enum

Public Enum EventTimingEnum
	kBefore
	kAfter
End Enum

Public Enum HandlingCodeEnum
	kEventNotHandled
End Enum

Public Enum ObjectTypeEnum
	kExtrudeFeatureObject
	kRevolveFeatureObject
	kHoleFeatureObject
	kFilletFeatureObject
	kChamferFeatureObject
End Enum
