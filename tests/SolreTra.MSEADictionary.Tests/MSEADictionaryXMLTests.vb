Imports System.IO
Imports SolreTra
Imports Xunit

Public Class MSEADictionaryXMLTests

    ''' <summary>
    ''' Each call writes a new temp file: a version 3 en_US dictionary whose set 25 has "Normal" (id
    ''' 0) and "Occupied" (id 1, version 2). extraSets is inserted as raw XML before the closing
    ''' tag, and the file is never deleted.
    ''' </summary>
    Private Shared Function LoadDictionary(Optional extraSets As String = "") As MSEADictionaryXML
        Dim path = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, "<dictionary version=""3"" language=""en_US"">" &
                          "<set id=""25""><enum id=""0"" string=""Normal""/><enum id=""1"" string=""Occupied"" version=""2""/></set>" &
                          extraSets & "</dictionary>")
        Return New MSEADictionaryXML(path)
    End Function

    <Fact>
    Public Sub LooksUpStringsAndIdsOfASet()
        Dim dic = LoadDictionary()
        ' The enum's version attribute 2 appears as the suffix " (v2)" on its text.
        Assert.Equal("Occupied (v2)", dic.GetMSEAStringFromDictionary("25", "1"))
        Assert.Equal("Occupied (v2)", dic.GetMSEAStringFromDictionary("25", "1")) ' second time from the cache
        ' "NORMAL" finds "Normal", so lookup by name ignores case.
        Assert.Equal(0, dic.GetMSEAEnumIDFromDictionaryXML("25", "NORMAL"))
        Assert.Equal("en_US", dic.Language)
    End Sub

    <Fact>
    Public Sub UnknownEnumNamesSetAndId()
        Dim dic = LoadDictionary()
        ' An unknown id yields a text naming the set and the id instead of an error, and an
        ' unknown name yields -1.
        Assert.Equal("SetID=25 / EnumID=7", dic.GetMSEAStringFromDictionary("25", "7"))
        Assert.Equal(-1, dic.GetMSEAEnumIDFromDictionaryXML("25", "Vacant"))
    End Sub

    <Fact>
    Public Sub SortedSetOfAMissingSetIsNothing()
        Dim dic = LoadDictionary()
        ' A set that does not exist gives Nothing; in the sorted set 25, "Normal" comes first.
        Assert.Null(dic.GetMSEAEnumSetFromDictionary("99", True))
        Assert.Equal("Normal", dic.GetMSEAEnumSetFromDictionary("25", True)(0))
    End Sub

    <Fact>
    Public Sub FiltersByTextWithAnApostrophe()
        Dim dic = LoadDictionary("<set id=""100""><enum id=""5"" string=""Offices""/><enum id=""6"" string=""Plant""/></set>" &
                                 "<set id=""5""><enum id=""0"" string=""Owner's Office""/></set>")
        Dim strings() As String = Nothing
        Dim ids() As String = Nothing
        ' The filter is in upper case and holds an apostrophe; only "Offices" (id 5 of set 100) is
        ' expected back, and "Plant" is dropped, although only set 5 holds text containing the
        ' filter.
        Assert.True(dic.GetMSEAEnumSetFromDictionaryFilteredByString("100", strings, ids, "OWNER'S"))
        Assert.Equal({"5"}, ids)
        Assert.Equal({"Offices"}, strings)
    End Sub

End Class
