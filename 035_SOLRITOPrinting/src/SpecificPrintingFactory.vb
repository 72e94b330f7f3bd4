' Picks the report printer for a position. A shared constructor scans the assembly once for
' ISpecificPrinting types carrying HdbSpecificPrintingAttribute, creates one instance of each and
' keeps them sorted by ascending Range. GetSpecificPrinting derives a printing category from the
' product, then GetSpecificPrintingObject walks that list and returns the first entry whose
' geometry cases, design codes, long/short flag and category all accept the request. When nothing
' matches, a new default long or short printer is built instead.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports ASFrame.Extensions

Public Class SpecificPrintingFactory
    Implements ISpecificPrintingFactory

    ''' <summary>
    ''' Holds one instance per attributed printing type, ordered by ascending attribute Range so
    ''' that lookups prefer lower values; only the shared constructor fills it.
    ''' </summary>
    Private Shared mAvailableCases As New List(Of ISpecificPrinting)

    ''' <summary>
    ''' The category starts as HDB and stays so for any product other than HDB or FDB. The unit
    ''' case, turned into a string, serves as the geometry case for the lookup.
    ''' </summary>
    Public Function GetSpecificPrinting(ByRef printOptions As SOLRITO.Contracts.IPrintOption, ByVal pos As HDBPosition, serviceContainer As IApplicationService) As ISpecificPrinting Implements ISpecificPrintingFactory.GetSpecificPrinting
        Dim pcat As EPrintingCategory = EPrintingCategory.HDB
        Dim calculationService = serviceContainer.GetService(Of ICalculationService)

        Select Case pos.Common.Product
            Case EProduct.HDB
                pcat = EPrintingCategory.HDB
                If pos.Arrangement.Art = EnumDictionary.HDBArt.HDBZ Then
                    pcat = EPrintingCategory.HDB_Z
                End If

                ' This check runs after the HDBZ test, so unit case 101 yields HDB_S even for an
                ' HDBZ arrangement.
                If pos.Common.UnitCase = 101 Then
                    pcat = EPrintingCategory.HDB_S
                End If


            Case EProduct.FDB
                pcat = EPrintingCategory.FDB
                ' Without an Pririra strategy, FDB positions are served by HDB-category
                ' layouts.
                If calculationService.PririraCalculationStrategy Is Nothing Then pcat = EPrintingCategory.HDB

        End Select
        Dim sp = GetSpecificPrintingObject(pos.Common.DesignCode,
                                           pos.Common.UnitCase.ToString(),
                                           printOptions.LongPrinting,
                                           pcat)


        ' The found object is the cached instance from mAvailableCases, not a new one, so each
        ' call overwrites the options and position set by the previous call; only
        ' SpecificPrintingBase types receive the options.
        If sp IsNot Nothing Then
            If TypeOf sp Is SpecificPrintingBase Then
                CType(sp, SpecificPrintingBase).Printingoptions = printOptions
            End If

            sp.Position = pos
            Return sp
        Else
            ' Reached when no registered printer fits, including when the design code or the unit
            ' case string is empty.
            Dim d As SpecificPrintingBase
            If printOptions.LongPrinting Then
                d = New SpecificPrintingDefault
            Else
                d = New SpecificShortPrintingDefault
            End If
            d.Printingoptions = printOptions
            d.Position = pos
            Return d
        End If
    End Function

    Shared Sub New()
        Dim types As Type()
        Try
            types = GetType(SpecificPrintingFactory).Assembly.GetTypes
        Catch ex As Reflection.ReflectionTypeLoadException
            ' Types whose references cannot be loaded (the WPF converter where WPF is missing) are
            ' left out; the report printers need none of them.
            types = ex.Types.Where(Function(type) type IsNot Nothing).ToArray()
        End Try
        ' Each matching type needs a parameterless constructor for Activator.CreateInstance, and
        ' only its first attribute is read.
        For Each t As Type In types
            If t.GetInterface("ISpecificPrinting") IsNot Nothing Then
                Dim attribs As Object() = t.GetCustomAttributes(GetType(HdbSpecificPrintingAttribute), False)
                If attribs.Length > 0 Then
                    Dim attr = CType(attribs(0), HdbSpecificPrintingAttribute)


                    Dim instance As ISpecificPrinting = CType(Activator.CreateInstance(t), ISpecificPrinting)
                    If mAvailableCases.Count = 0 Then
                        mAvailableCases.Add(instance)
                    Else
                        ' Insert before the first entry with a strictly greater Range to keep the
                        ' list sorted, so equal Ranges stay in discovery order. Example: ranges
                        ' 1,5 plus a new 3 give 1,3,5; a new 5 finds no greater entry and is
                        ' appended by the Contains check below.
                        For i As Integer = 0 To mAvailableCases.Count - 1
                            attribs = mAvailableCases(i).GetType.GetCustomAttributes(GetType(HdbSpecificPrintingAttribute), False)
                            ' Every listed entry was added only after its attribute was found, so
                            ' index 0 exists.
                            Dim iattr = CType(attribs(0), HdbSpecificPrintingAttribute)

                            If attr.Range < iattr.Range Then
                                mAvailableCases.Insert(i, instance)
                                Exit For
                            End If
                        Next

                        If mAvailableCases.Contains(instance) = False Then
                            mAvailableCases.Add(instance)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Public Shared Function GetSpecificPrintingObject(ByVal designCode As String, ByVal geometryCase As String) As ISpecificPrinting
        ' Defaults to long printing in the HDB category.
        Return GetSpecificPrintingObject(designCode, geometryCase, True, EPrintingCategory.HDB)
    End Function


    Public Shared Function GetSpecificPrintingObject(ByVal designCode As String, ByVal geometryCase As String, ByVal isLongPrinting As Boolean, ByVal printingCategory As EPrintingCategory) As ISpecificPrinting
        Dim res As ISpecificPrinting = Nothing

        ' An empty code or case matches nothing, and GetSpecificPrinting then falls back to a
        ' default printer.
        If geometryCase.Length = 0 Or designCode.Length = 0 Then
            Return Nothing
        End If

        ' Scans in ascending Range order and stops at the first full match, so the lowest Range
        ' wins when several printers qualify.
        For i As Integer = 0 To mAvailableCases.Count - 1
            Dim attr = mAvailableCases(i).GetType.GetCustomAttributes(GetType(HdbSpecificPrintingAttribute), False)(0)
            Dim ca As HdbSpecificPrintingAttribute = CType(attr, HdbSpecificPrintingAttribute)

            '--------------------------------
            '1. Prüfen, ob der Geometriefall zugelassen ist
            '' NEUE REGELUNG GEOMETRY: 1,-3,-4, DESIGNCODE 1.1,2.1
            Dim bGeo As Boolean = False
            If ca.GeometryCases.Trim.Equals("All") Then
                bGeo = True
            ElseIf ca.GeometryCases.IndexOf("All") < 0 And ca.GeometryCases.IndexOf("\-") < 0 Then
                Dim a = ca.GeometryCases.Split(","c)
                For j As Integer = 0 To a.GetUpperBound(0)
                    If geometryCase.Equals(a(j).Trim()) Then
                        bGeo = True
                        Exit For
                    End If

                Next
            Else
                '''''Neue Konvention!
                bGeo = True
                ' Text containing All or \- is read as exclusions: everything passes except the
                ' segments split out by \-. For example, "All\-101\-102" gives the segments All,
                ' 101 and 102, so "101" is rejected and "5" accepted.
                Dim a = ca.GeometryCases.Replace("\-", "^").Split("^"c)
                For j As Integer = 0 To a.GetUpperBound(0)
                    If geometryCase.Equals(a(j).Trim()) Then
                        bGeo = False
                        Exit For
                    End If
                Next
            End If

            '---------------------------------
            '2. Prüfen, ob der Designcode zugelassen ist
            Dim bDesign As Boolean = False
            If ca.DesignCodes.Trim.Equals("All") Then
                bDesign = True
            ElseIf ca.DesignCodes.IndexOf("All") < 0 And ca.DesignCodes.IndexOf("\-") < 0 Then
                Dim a = ca.DesignCodes.Split(","c)
                For j As Integer = 0 To a.GetUpperBound(0)
                    If designCode.Equals(a(j).Trim()) Then
                        bDesign = True
                        Exit For
                    End If
                Next
            Else
                '''''Neue Konvention!
                bDesign = True
                Dim a = ca.DesignCodes.Replace("\-", "^").Split("^"c)
                For j As Integer = 0 To a.GetUpperBound(0)
                    If designCode.Equals(a(j).Trim()) Then
                        bDesign = False
                        Exit For
                    End If
                Next
            End If


            '4. Prüfen, ob der PrintingCategory passt
            Dim bLongPrinting As Boolean = ca.IsLongPrinting.Equals(isLongPrinting)

            ' All four conditions must hold; res stays Nothing if no entry passes them.
            If bGeo Then
                If bDesign Then
                    If bLongPrinting Then
                        If ca.PrintingCategory = printingCategory Then
                            res = mAvailableCases(i)
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        Return res
    End Function

End Class
