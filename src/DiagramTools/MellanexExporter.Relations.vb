' Writes one connector into the exported XML as a child of relationNode. A connector is written
' only when it has a stereotype, both its ends are in drawnElementIds, and its stereotype is one
' of the six handled. The stereotype picks the node name and decides which end becomes which uuid
' attribute. Each written node then gets its extensions, points and tagged values.
Namespace DiagramTools
Partial Friend Class MellanexExporter

    Private Sub WriteRelation(conn As ConnectorWrapper)

        If conn.Stereotype = "" Then
            Exit Sub
        End If

        ' A connector with either end outside drawnElementIds is left out.
        If drawnElementIds.Contains(conn.ClientId) = False Then
            Exit Sub
        End If

        If drawnElementIds.Contains(conn.SupplierId) = False Then
            Exit Sub
        End If

        Dim conNode As XmlNodeWrapper
        Select Case conn.Stereotype
            Case "Interaction"
                Dim targetElem As EA.Element = AppState.GetCachedElement(conn.SupplierId)
                ' Interactions are exported only when the target is an MELLANEX requirement or an
                ' ExternalRequirement.
                If AppState.IsRequirementElement(targetElem, False) = False And targetElem.Stereotype <> "ExternalRequirement" Then
                    Exit Sub
                End If

                ' The source attributes use the ID from GetRootClientId rather than the
                ' connector's own client; a result of -1 leaves the connector out.
                Dim startRequirementID = GetRootClientId(conn)

                If startRequirementID = -1 Then
                    Exit Sub
                End If

                conNode = relationNode.AddElement("interaction")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                conNode.AddAttribute("source_uuid", AppState.Uuids.GetGuid(startRequirementID))
                conNode.AddAttribute("target_uuid", AppState.Uuids.GetGuid(conn.SupplierId))
                ' AppState.IdsByGuid is indexed by uuid, not by element ID.
                conNode.AddAttribute("source_id", AppState.IdsByGuid(AppState.Uuids.GetGuid(startRequirementID)))
                conNode.AddAttribute("target_id", AppState.IdsByGuid(AppState.Uuids.GetGuid(conn.SupplierId)))

            Case "GroupPair"
                conNode = relationNode.AddElement("requirementGroupPairing")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                ' Group and requirement pairings keep the connector's direction, with the client
                ' as set1 and the supplier as set2, both through GetUuid.
                conNode.AddAttribute("set1_uuid", GetUuid(conn.ClientId))
                conNode.AddAttribute("set2_uuid", GetUuid(conn.SupplierId))

            Case "RequirementPair"
                conNode = relationNode.AddElement("requirementPairing")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                conNode.AddAttribute("set1_uuid", GetUuid(conn.ClientId))
                conNode.AddAttribute("set2_uuid", GetUuid(conn.SupplierId))

            Case "Participation"
                conNode = relationNode.AddElement("containerRequirementGroupOwnRequirement")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                Dim clientElem As EA.Element = AppState.GetCachedElement(conn.ClientId)
                ' The end whose client stereotype contains RequirementGroup decides the parent: a
                ' RequirementGroup client is the parent of the supplier, and any other client
                ' becomes the child of the supplier.
                If clientElem.Stereotype.Contains("RequirementGroup") Then
                    conNode.AddAttribute("parent_uuid", AppState.Uuids.GetGuid(conn.ClientId))
                    conNode.AddAttribute("child_uuid", AppState.Uuids.GetGuid(conn.SupplierId))
                Else
                    conNode.AddAttribute("parent_uuid", AppState.Uuids.GetGuid(conn.SupplierId))
                    conNode.AddAttribute("child_uuid", AppState.Uuids.GetGuid(conn.ClientId))
                End If

            Case "Leading"

                conNode = relationNode.AddElement("constraintPairing")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                Dim clientElem As EA.Element = AppState.GetCachedElement(conn.ClientId)
                ' A client whose stereotype contains NFSR or SRInstance is the constraint, and the
                ' supplier's classifier GUID is the target; otherwise the roles swap.
                If clientElem.Stereotype.Contains("NFSR") Or clientElem.Stereotype.Contains("SRInstance") Then
                    conNode.AddAttribute("constraint_uuid", AppState.Uuids.GetGuid(conn.ClientId))
                    conNode.AddAttribute("constraintTarget_uuid", GetClassifierGuid(conn.SupplierId))
                Else
                    conNode.AddAttribute("constraint_uuid", AppState.Uuids.GetGuid(conn.SupplierId))
                    conNode.AddAttribute("constraintTarget_uuid", GetClassifierGuid(conn.ClientId))
                End If

            ' FFI keeps the connector's direction, with the client as source and the supplier as
            ' target.
            Case "FFI"
                conNode = relationNode.AddElement("coexistenceTarget")

                ' Add attributes
                conNode.AddConnectorAttributes(conn)
                conNode.AddAttribute("source_uuid", AppState.Uuids.GetGuid(conn.ClientId))
                conNode.AddAttribute("target_uuid", AppState.Uuids.GetGuid(conn.SupplierId))

            Case Else
                ' Improve when add new connector
                Exit Sub
        End Select

        ' Add extension node
        conNode.AddExtensions(conn)

        ' Add points node
        WritePoints(conNode, conn)

        ' Add tagged value node
        conNode.AddTaggedValues(conn)


    End Sub

End Class
End Namespace
