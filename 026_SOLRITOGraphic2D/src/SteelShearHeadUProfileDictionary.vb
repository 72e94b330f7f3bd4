''' <summary>
''' Fixed table of U-profiles keyed by height in millimetres, filled in the constructor with 15
''' sizes from 100 to 400. Each key equals the profile's H argument. Looking up an absent height
''' such as 330 through the indexer throws KeyNotFoundException, so use TryGetValue or ContainsKey.
''' Because the table is a plain Dictionary, callers can still add or remove entries after
''' construction.
''' </summary>
Public Class SteelShearHeadUProfileDictionary
    Inherits Dictionary(Of Integer, SteelShearHeadUProfile)
    Public Sub New()
        MyBase.Add(100, New SteelShearHeadUProfile(100, 50, 6, 8.5, 8.5, 4.5, 64))
        MyBase.Add(120, New SteelShearHeadUProfile(120, 55, 7, 9.0, 9, 4.5, 82))
        MyBase.Add(140, New SteelShearHeadUProfile(140, 60, 7, 10, 10, 5, 97))
        MyBase.Add(160, New SteelShearHeadUProfile(160, 65, 7.5, 10.5, 10.5, 5.5, 116))
        MyBase.Add(180, New SteelShearHeadUProfile(180, 70, 8, 11, 11, 5.5, 133))
        MyBase.Add(200, New SteelShearHeadUProfile(200, 75, 8.5, 11.5, 11.5, 6, 151))
        MyBase.Add(220, New SteelShearHeadUProfile(220, 80, 9, 12.5, 12.5, 6.5, 166))
        MyBase.Add(240, New SteelShearHeadUProfile(240, 85, 9.5, 13, 13, 6.5, 185))
        MyBase.Add(260, New SteelShearHeadUProfile(260, 90, 10, 14, 14, 7, 201))
        MyBase.Add(280, New SteelShearHeadUProfile(280, 95, 10, 15, 15, 7.5, 216))
        MyBase.Add(300, New SteelShearHeadUProfile(300, 100, 10, 16, 16, 8, 232))
        MyBase.Add(320, New SteelShearHeadUProfile(320, 100, 14, 17.5, 17.5, 8.75, 247))
        MyBase.Add(350, New SteelShearHeadUProfile(350, 100, 14, 16, 16, 8, 283))
        MyBase.Add(380, New SteelShearHeadUProfile(380, 102, 13.5, 16, 16, 8, 313))
        MyBase.Add(400, New SteelShearHeadUProfile(400, 110, 14, 18, 18, 9, 325))
    End Sub
End Class
