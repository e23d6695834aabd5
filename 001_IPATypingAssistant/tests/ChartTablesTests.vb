' Loads the tables the assistant ships through its own CSV reader, as ReadIPAChartData does,
' without touching WPF (Mono has none).
Public Class ChartTablesTests

    Private Shared ReadOnly Shipped As New Resources.ResourceManager("IPA_Typing_Assistant.Resources", GetType(IPA_Typing_Assistant.CSV).Assembly)

    Private Shared Function Load(Name As String) As DataTable
        Dim DSet As New DataSet
        DSet.Tables.Add(New DataTable("Table1"))
        IPA_Typing_Assistant.CSV.ReadResourceintoDataset(Shipped.GetString(Name), DSet, 0)
        Return DSet.Tables(0)
    End Function

    <Fact>
    Public Sub KeyTableHasARowForEveryMappedKey()
        ' The keys KeyBoardHookClass.DisplayChar maps.
        Dim Keys = "abcdefghijlmnorstuvwxyz12345,./;'[]\`-=".Select(Function(C) C.ToString())
        Dim Table = Load("characters")
        Assert.True(Table.Columns.Count >= 6)
        Dim Found = Table.Rows.Cast(Of DataRow)().Select(Function(R) CStr(R(0))).ToList()
        Assert.Empty(Keys.Except(Found))
        ' Shift+e pressed three times types the key's first, second and third symbols in turn;
        ' a short row's missing cells read "", as FindCharacter compares them.
        Dim E = Table.Rows.Cast(Of DataRow)().First(Function(R) R(0) = "e")
        Assert.Equal({"ə", "ɛ", "ɘ"}, {E(1), E(2), E(3)})
        Dim F = Table.Rows.Cast(Of DataRow)().First(Function(R) R(0) = "f")
        Assert.Equal("", F(2))
        Assert.All(Table.Rows.Cast(Of DataRow)(), Sub(R) Assert.NotEqual("", R(1)))
    End Sub

    <Fact>
    Public Sub ChartTablesHaveTheirShapes()
        Dim Consonants = Load("Consonants")
        Assert.Equal({"Bilabial", "Labio-dental", "Dental", "Alveolar", "Post-alveolar", "Retroflex", "Palatal", "Velar", "Uvular", "Pharyngeal", "Glottal"},
                     Consonants.Columns.Cast(Of DataColumn)().Skip(1).Select(Function(C) C.ColumnName).ToArray())
        Assert.Equal("p b", Consonants.Rows(0)("Bilabial"))
        For Each Name In {"clicks", "voiced_implosives", "other_symbols", "diacritics1", "diacritics2", "diacritics3", "diacritics4", "tones", "tones2"}
            Dim Table = Load(Name)
            Assert.Equal(2, Table.Columns.Count)
            Assert.All(Table.Rows.Cast(Of DataRow)(), Sub(R) Assert.NotEqual("", R(1)))
            ' A diacritic is written as its letter and the combining mark, so the chart offers the mark.
            Assert.All(Table.Rows.Cast(Of DataRow)(), Sub(R) Assert.Equal(CStr(R(1)).Normalize(Text.NormalizationForm.FormD), R(1)))
        Next
        Assert.Contains("<Modulus>", Shipped.GetString("_public"))
        Assert.DoesNotContain("<D>", Shipped.GetString("_public"))
    End Sub

End Class
