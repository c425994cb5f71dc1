''' <summary>
''' Collects text lines into named blocks, each a StringBuilder paired with its group name, kept in
''' an array that grows by one slot per new group. AddFeldWert trims its inputs and calls AddGroup
''' so that the group exists, then appends a line to that group's block. Callers read blocks back by
''' index, from 0 to GetCountGroup minus one, and index 0 is the blank group the constructor
''' creates.
''' </summary>
Public Class clsMemoGroupBuilder

    Private oSB As StringBuilderMitTag()

    Public Sub AddGroup(sGruppe As String)
        If sGruppe.Trim = "" Then Exit Sub
        sGruppe = sGruppe.Trim
        ' The match ignores case, so "Adresse" and "ADRESSE" share one block, and the first
        ' spelling is kept as the tag.
        For Each oSBMT In oSB
            If oSBMT.oTag.ToLower = sGruppe.ToLower Then
                Exit Sub
            End If
        Next

        Dim Index As Integer = oSB.GetUpperBound(0)
        ReDim Preserve oSB(Index + 1)
        oSB(Index + 1) = New StringBuilderMitTag
        oSB(Index + 1).oStringBuilder = New Text.StringBuilder
        oSB(Index + 1).oTag = sGruppe


    End Sub

    'fügt eine Zeile in einen Block ein, wenn dieser existiert, ansonsten wird er neu 
    'angelegt. Als Tag wird "Gruppe" verwendet
    Public Sub AddFeldWert(sGruppe As String,
                           sFeld As String,
                           sWert As String)
        sGruppe = sGruppe.Trim
        sFeld = sFeld.Trim
        sWert = sWert.Trim

        If sGruppe <> "" AndAlso
           sFeld <> "" Then

            AddGroup(sGruppe)

            ' For Each copies each structure, but the copy holds the same StringBuilder reference,
            ' so AppendLine reaches the stored block.
            For Each oSBMT In oSB
                If sGruppe.ToLower = oSBMT.oTag.ToLower Then
                    If sWert <> "" Then
                        oSBMT.oStringBuilder.AppendLine($"{sFeld}: {sWert}")
                    Else
                        oSBMT.oStringBuilder.AppendLine(sFeld)
                    End If

                    Exit Sub
                End If
            Next

            AddGroup(sGruppe)
            AddFeldWert(sGruppe, sFeld, sWert)
        End If

    End Sub


    Public Function GetCountGroup() As Integer
        ' The count includes the constructor's blank slot 0.
        Return oSB.GetUpperBound(0) + 1
    End Function

    Public Function GetGroup(nGruppe As Integer) As String
        Return oSB(nGruppe).oTag
    End Function

    Public Function GetBlock(nGruppe As Integer, ByRef sGruppe As String) As String
        sGruppe = oSB(nGruppe).oTag
        Return oSB(nGruppe).oStringBuilder.ToString
    End Function

    Public Sub New()
        ReDim oSB(0)
        oSB(0) = New StringBuilderMitTag
        oSB(0).oTag = ""
        oSB(0).oStringBuilder = New Text.StringBuilder
    End Sub


    Private Structure StringBuilderMitTag
        Dim oStringBuilder As Text.StringBuilder
        Dim oTag As String
    End Structure

End Class
