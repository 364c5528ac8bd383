Imports System.Xml

''' <summary>
''' What VisiXMLParser reads: the document, its V_PARLIST nodes by dictionary (first pass) and
''' the neutral types made from them (second pass).
''' </summary>
Public Class DatenAusVisi
    Public mydoc As New XmlDocument

    Public myProjectNodeListe As New List(Of XmlNode)
    Public myElektrodeNodeListe As New List(Of XmlNode)
    Public myWerkstueckNodeListe As New List(Of XmlNode)
    Public myElektrodeGroupNodeListe As New List(Of XmlNode)
    Public myElektrodeSetNodeListe As New List(Of XmlNode)

    Public myProjectNeutralListe As New List(Of VisiXML.Project)
    Public myElektrodenNeutralListe As New List(Of VisiXML.ElektrodenDaten)
    Public myWerkstueckNeutralListe As New List(Of VisiXML.Werkstueck)
    Public myElektrodeGroupNeutralListe As New List(Of VisiXML.Gruppe)
    Public myElektrodeSetNeutralListe As New List(Of VisiXML.ElektrodenSet)
End Class
