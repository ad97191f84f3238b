Imports Xunit
Imports Zallevia.Framework.WindowsControls

Public Class ConvertExtendedTypeTests

    <Fact>
    Public Sub MapsTypeNamesIgnoringCase()
        ' ZipCode and POSTALCODE both give PostalCode, so case is ignored and a type can have more
        ' than one name.
        Assert.Equal(ExtendedType.PostalCode, ConvertExtendedType.StringToExtendedType("ZipCode"))
        Assert.Equal(ExtendedType.PostalCode, ConvertExtendedType.StringToExtendedType("POSTALCODE"))
        ' smalldatetime, a database column type name, also maps to DateTime.
        Assert.Equal(ExtendedType.DateTime, ConvertExtendedType.StringToExtendedType("smalldatetime"))
        Assert.Equal(ExtendedType.RepositoryObject, ConvertExtendedType.StringToExtendedType("CGIRepositoryObject"))
        Assert.Equal(ExtendedType.FileFolder, ConvertExtendedType.StringToExtendedType("File Folder"))
    End Sub

    <Fact>
    Public Sub UnknownOrPaddedNameGivesNull()
        ' Names are matched as given, without trimming: a leading space gives Null, and so does
        ' FileFolder, whose mapped name is File Folder.
        Assert.Equal(ExtendedType.Null, ConvertExtendedType.StringToExtendedType("Phone"))
        Assert.Equal(ExtendedType.Null, ConvertExtendedType.StringToExtendedType(" Email"))
        Assert.Equal(ExtendedType.Null, ConvertExtendedType.StringToExtendedType("FileFolder"))
    End Sub

End Class
