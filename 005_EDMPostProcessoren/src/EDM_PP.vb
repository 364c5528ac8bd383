' Contract for a post-processor that turns electrode and workpiece lists into written output
' files.
Imports System.IO
Imports EDM_Datenmodell.VisiXML

Public Interface EDM_PP

    Function exportierePP(elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck), filename As String) As List(Of System.IO.FileInfo)

End Interface
