Imports EA
Namespace DiagramTools
Friend Class RequirementDropHandler
	Dim lastDropTime As DateTime
	Dim dropOffset As Integer
	Sub New()
		lastDropTime = Now
	End Sub
	''' <summary>
	''' Reagieren auf das Ziehen von Requirements ins Diagramm = Instanziierung
	''' </summary>
	''' <param name="Info"></param>
	''' <param name="newObj"></param>
	''' <param name="Diag"></param>
	''' <returns></returns>
	Public Function OnElementDropped(ByVal Info As EventProperties, ByRef newObj As Element, ByRef Diag As MellanexDiagram) As Boolean
		' Any runtime error jumps to done, so the function then returns False.
		On Error GoTo done
		
		' Elements with stereotype SG are never instantiated.
		If newObj.Stereotype = "SG" Then Return False
		Dim newElement As Element, instanceStereotype As String, colorValue As Integer, colorEntry As ColorEntry, packageHandle As PackageHandle
		If AppState.Project.IsInstanceModel Then 'Instanziierung aus der Modellstruktur heraus 
			'newObj ist Quelle
			
			instanceStereotype = ""
			If newObj.Type = "Requirement" And newObj.HasStereotype("MELLANEX::SR") Then
				instanceStereotype = "SRInstance"
			ElseIf newObj.Type = "Requirement" And newObj.HasStereotype("MELLANEX::NFSR") Then
				instanceStereotype = "NFSRInstance"
			ElseIf newObj.Type = "Class" And newObj.HasStereotype("MELLANEX::Element") Then
				instanceStereotype = "ElementInstance"
			End If
			If instanceStereotype = "" Then Return False
			' Instances are only created on SRSD, SRAD and SCD diagrams.
			If Diag.DiagramKind <> "SRSD" And Diag.DiagramKind <> "SRAD" And Diag.DiagramKind <> "SCD" Then Return False
			
			AppState.IgnoreNextUpdate = True
			Diag.SaveDiagram()
			packageHandle = New PackageHandle(Diag.PackageId)
			' The instance object goes into the package that owns the diagram.
			newElement = packageHandle.AddElement("", "Object")
			newElement.ClassifierID = newObj.ElementID
			newElement.Stereotype = instanceStereotype
			newElement.Name = newObj.Name
			newElement.Alias = newObj.Alias
			' Contains matches both SRInstance and NFSRInstance, but not ElementInstance.
			If AppState.Project.ColorizeInstances And instanceStereotype.Contains("SRInstance") Then
				' Colour comes from the source's stereotype; no entry leaves the default look.
				colorEntry = AppState.Project.SrTypes(newObj.Stereotype)
				If colorEntry Is Nothing = False Then
					colorValue = colorEntry.Color.ToBgr()
					newElement.SetAppearance(1, 0, colorValue)
				End If
			End If
			' The element is saved before its tagged values are refreshed and synced from the
			' source.
			newElement.Update()
			newElement.TaggedValues.Refresh()
			'Setzen der Export-Kennung
			ElementTagHelper.SyncStereotypeTags(newObj, newElement)
			
		Else
			'Instanziierung vom Diagramm aus: newObj wird eine Instanz
			
			If newObj.Type <> "Requirement" Or newObj.HasStereotype("MELLANEX::SR") = False And newObj.HasStereotype("MELLANEX::NFSR") = False Then Return False
			' DroppedID later becomes ParentID, so a drop with ID 0 is ignored.
			If Info.Get("DroppedID").Value = "0" Then Return False
			AppState.IgnoreNextUpdate = True
			Diag.SaveDiagram()
			'Verhindern einer Doppelinstanziierung
			If Diag.GetObjectWrapper(newObj.ElementID) Is Nothing = False Then
				Dialogs.ShowWarning(My.Resources.Resources.ErrorDuplicateElement)
				' True marks the drop as handled even though nothing is added.
				Return True
			End If
			newElement = newObj
		End If
		
		'An die Originalklasse anheften
		If Math.Abs(DateDiff(DateInterval.Second, Now, lastDropTime)) > 2 Then dropOffset = 0
		Dim newObject As New DiagramObjectData
		With newObject
			.ElementId = newElement.ElementID
			.DiagramId = Diag.DiagramId
			.Left = Info.Get("PositionX").Value + dropOffset * 10
			' Top is the negated PositionY, and Bottom lies 60 below it, so the object is 130 by
			' 60. Example: the third quick drop at (100, 200) gives Left 120, Top -220.
			.Top = -Info.Get("PositionY").Value - dropOffset * 10
			.Right = .Left + 130
			.Bottom = .Top - 60
		End With
		dropOffset += 1
		
		lastDropTime = Now
		
		Dim collection As New ElementCollection(Diag, False)
		collection.ShiftSequences(1)
		collection.AddElement(newObject)
		collection.UpdateAll()
		
		newElement.ParentID = Info.Get("DroppedID").Value
		newElement.Update()
		Diag.ReloadDiagram()
		Return True
done: 'ID nicht gefunden
	End Function
	''' <summary>
	''' Reagieren auf das Anhängen einer Connection: Abgehende Assoz. bei einer Instanz = Interaktion erlaubt oder nicht
	''' </summary>
	''' <param name="Info"></param>
	''' <returns></returns>
	Public Function HasInteractionConnector(ByVal Info As EventProperties) As Boolean
		' Val and CLng reduce the ClientID to a number before it is put into the query.
		Dim SQL As String = $"SELECT c.Connector_ID FROM t_connector c, t_object os WHERE c.Connector_Type = 'Association' AND c.Stereotype LIKE '%Interaction' AND c.Start_Object_ID = os.Object_ID AND (os.Object_Type = 'Requirement' OR os.Stereotype LIKE '%SRInstance') AND os.Object_ID = {CLng(Val(Info.Get("ClientID").Value))}" 'Sichergehen
		Dim result As New QueryResult(SQL)
		' If no row is found, the function returns the default False.
		If Not result.IsEmpty Then Return True
	End Function
End Class
End Namespace
