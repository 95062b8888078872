''' <summary>
''' Writes the event schemas from the program's resources into the folder its builders validate
''' against (under MONO_IOMAP=all, a relative folder under the working directory).
''' </summary>
Public Module EsquemasXsd
    Public Sub GravaXsdCAT()
        Dim pasta = Path.GetDirectoryName(My_eSocial2210.XSD)
        Directory.CreateDirectory(pasta)
        File.WriteAllText(My_eSocial2210.XSD, Global.RalvaNia.My.Resources.evtCAT)
        File.WriteAllText(Path.Combine(pasta, "xmldsig-core-schema.xsd"), Global.RalvaNia.My.Resources.xmldsig_core_schema)
    End Sub
End Module
