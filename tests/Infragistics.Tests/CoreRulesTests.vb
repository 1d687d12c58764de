' Tests of the rules the core files of the control suite (Infragistics) hold: FontData, ValueList, key action mappings.
Imports System.Drawing.Printing
Imports Infragistics.Win
Imports Infragistics.Win.Printing

Namespace InfragisticsTests

    Public Class CoreRulesTests

#Region "FontData"

        <Fact>
        Public Sub FontData_TracksNonDefaultSettings_AndResetClearsThem()
            Dim fd As New FontData()
            fd.Bold = DefaultableBoolean.True
            fd.Name = "Arial"
            Assert.Equal(AppearancePropFlags.FontBold Or AppearancePropFlags.FontName, fd.NonDefaultSettings)
            fd.Bold = DefaultableBoolean.Default
            Assert.Equal(AppearancePropFlags.FontName, fd.NonDefaultSettings)
            fd.Reset()
            Assert.Equal(CType(0, AppearancePropFlags), fd.NonDefaultSettings)
            Assert.Equal(DefaultableBoolean.Default, fd.Bold)
        End Sub

        <Fact>
        Public Sub Appearance_CreateFont_AppliesFontDataToTheBaseFont()
            Dim app As New Appearance()
            app.FontData.Bold = DefaultableBoolean.True
            app.FontData.SizeInPoints = 14
            Using baseFont As New Font(FontFamily.GenericSansSerif, 9)
                Using f As Font = app.CreateFont(baseFont)
                    Assert.True(f.Bold)
                    Assert.Equal(14.0F, f.SizeInPoints)
                    Assert.Equal(baseFont.FontFamily.Name, f.FontFamily.Name)
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub Appearance_CreateFont_ScalesASizeEqualToTheBaseSize()
            Dim app As New Appearance()
            app.FontData.SizeInPoints = 9
            Using baseFont As New Font(FontFamily.GenericSansSerif, 9)
                Using f As Font = app.CreateFont(baseFont, 2)
                    Assert.Equal(18.0F, f.SizeInPoints)
                End Using
            End Using
        End Sub

#End Region

#Region "ValueList"

        Private Shared Function MakeList() As ValueList
            Dim vl As New ValueList()
            vl.ValueListItems.Add(3, "Cherry")
            vl.ValueListItems.Add(1, "apple")
            vl.ValueListItems.Add(2, "Banana")
            Return vl
        End Function

        <Fact>
        Public Sub ValueList_FindsItemsByDataValueAndText()
            Dim vl As ValueList = MakeList()
            Assert.Equal("Banana", vl.FindByDataValue(2).DisplayText)
            Assert.Null(vl.FindByDataValue(9))
            Dim index As Integer = -1
            ' Text matching ignores case.
            Assert.Equal(1, CType(vl, IValueList).GetValue("APPLE", index))
            Assert.Equal("Cherry", CType(vl, IValueList).GetText(3, index))
        End Sub

        <Fact>
        Public Sub ValueList_SortStyle_OrdersItemsByTextOrValue()
            Dim vl As ValueList = MakeList()
            vl.SortStyle = ValueListSortStyle.Ascending
            vl.FindByDataValue(1)
            Assert.Equal(New String() {"apple", "Banana", "Cherry"}, ItemTexts(vl))
            vl.SortStyle = ValueListSortStyle.DescendingByValue
            vl.FindByDataValue(1)
            Assert.Equal(New String() {"Cherry", "Banana", "apple"}, ItemTexts(vl))
        End Sub

        Private Shared Function ItemTexts(ByVal vl As ValueList) As String()
            Dim texts As New List(Of String)()
            For i As Integer = 0 To vl.ValueListItems.Count - 1
                texts.Add(vl.ValueListItems(i).DisplayText)
            Next
            Return texts.ToArray()
        End Function

#End Region

#Region "Key action mappings"

        Private Enum TestAction
            MoveNext
            MovePrevious
            Expand
        End Enum

        Private Class TestMapping
            Inherits KeyActionMappingBase

            Public Sub New(ByVal key As Keys, ByVal action As TestAction, ByVal disallowed As Long, ByVal required As Long, ByVal specialRequired As SpecialKeys)
                MyBase.New(key, action, disallowed, required, 0, specialRequired)
            End Sub
        End Class

        Private Class TestMappings
            Inherits KeyActionMappingsBase

            Public Sub New()
                MyBase.New(4)
            End Sub

            Public Overrides Sub LoadDefaultMappings()
                Me.Add(New TestMapping(Keys.Right, TestAction.MoveNext, 0, 0, 0))
                Me.Add(New TestMapping(Keys.Left, TestAction.MovePrevious, 0, 0, 0))
            End Sub

            Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
                ' Expand needs state bit 1 and is barred by state bit 2.
                Return New ActionStateMappingsCollection(New ActionStateMapping() {
                    New ActionStateMapping(TestAction.Expand, 2, 1),
                    New ActionStateMapping(TestAction.MoveNext, 0, 0)})
            End Function
        End Class

        <Fact>
        Public Sub KeyActionMappings_LoadDefaultsOnce_ClearStaysEmpty_ResetReloads()
            Dim m As New TestMappings()
            Assert.Equal(2, m.Count)
            m.Clear()
            Assert.Equal(0, m.Count)
            m.Reset()
            Assert.Equal(2, m.Count)
        End Sub

        <Fact>
        Public Sub KeyActionMappings_MatchKeyModifiersAndStopAtBypass()
            Dim m As New TestMappings()
            Assert.True(m.IsKeyMapped(Keys.Right, 0))
            Assert.False(m.IsKeyMapped(Keys.Up, 0))
            Dim ctrlRight As New TestMapping(Keys.Right, TestAction.Expand, 0, 0, SpecialKeys.Ctrl)
            ctrlRight.ByPassTrailingActions = True
            m.Insert(0, ctrlRight)
            m.Add(New TestMapping(Keys.Right, TestAction.MovePrevious, 0, 0, SpecialKeys.Ctrl))
            ' Ctrl+Right: the bypassing mapping ends the list before the trailing ones.
            Assert.Equal(New KeyActionMappingBase() {ctrlRight}, m.GetActionMappings(Keys.Right, 0, SpecialKeys.Ctrl))
            ' Plain Right: only the mapping without a required Ctrl applies.
            Assert.Single(m.GetActionMappings(Keys.Right, 0, 0))
            Assert.True(m.IsKeyMapped(Keys.Control Or Keys.Right, 0))
        End Sub

        <Fact>
        Public Sub KeyActionMappings_ActionAllowedOnlyWithRequiredAndWithoutDisallowedState()
            Dim m As New TestMappings()
            Assert.True(m.IsActionAllowed(TestAction.Expand, 1))
            Assert.True(m.IsActionAllowed(TestAction.Expand, 1 Or 4))
            Assert.False(m.IsActionAllowed(TestAction.Expand, 0))
            Assert.False(m.IsActionAllowed(TestAction.Expand, 1 Or 2))
            Assert.False(m.IsActionAllowed(TestAction.MovePrevious, 0))
        End Sub

#End Region

#Region "Splitter"

        Private Class TestSplitter
            Inherits SplitterUIElement

            Public Adjusted As New List(Of Point)()

            Public Sub New(ByVal parent As UIElement)
                MyBase.New(parent, True)
            End Sub

            Protected Overrides Sub OnElementAdjusted(ByVal delta As Point)
                Me.Adjusted.Add(delta)
            End Sub
        End Class

        <Fact>
        Public Sub SplitterUIElement_DraggedAndApplied_MovesAndReportsTheAdjustment()
            Dim splitter As New TestSplitter(New TestSplitter(Nothing))
            splitter.Rect = New Rectangle(100, 0, 7, 400)
            splitter.Adjusted.Clear()
            splitter.ApplyAdjustment(New Point(30, 0))
            Assert.Equal(New Rectangle(130, 0, 7, 400), splitter.Rect)
            Assert.Equal(New Point() {New Point(30, 0)}, splitter.Adjusted.ToArray())
        End Sub

#End Region

#Region "Printing"

        <Fact>
        Public Sub UltraPrintDocument_SaveOverALongerFile_LeavesOnlyTheNewSave()
            Dim file As String = System.IO.Path.GetTempFileName()
            Try
                Dim longer As New UltraPrintDocument()
                longer.Header.TextLeft = New String("x"c, 4000)
                Dim shorter As New UltraPrintDocument()
                shorter.Header.TextLeft = "Title"

                longer.SaveAsXml(file)
                shorter.SaveAsXml(file)
                Dim loaded As New UltraPrintDocument()
                loaded.LoadFromXml(file)
                Assert.Equal("Title", loaded.Header.TextLeft)

                longer.SaveAsBinary(file)
                shorter.SaveAsBinary(file)
                Using saved As New System.IO.MemoryStream()
                    shorter.SaveAsBinary(saved)
                    Assert.Equal(saved.ToArray(), System.IO.File.ReadAllBytes(file))
                End Using
            Finally
                System.IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub UltraPrintDocument_SectionHeightChange_RaisesPropertyChanged()
            Dim document As New UltraPrintDocument()
            Dim changes As New List(Of Infragistics.Shared.PropChangeInfo)()
            AddHandler document.PropertyChanged, Sub(s, e) changes.Add(e.ChangeInfo)
            document.Header.Height = document.Header.Height + 20
            Assert.Single(changes)
            Assert.NotNull(changes(0).FindPropId(UltraPrintDocumentPropertyIds.Height))
        End Sub

        <Fact>
        Public Sub UltraPrintPreview_FailedPrintOrPreview_PutsBackTheDocumentsController()
            ' No printer is installed here, so both printing and preview generation throw.
            Dim document As New UltraPrintDocument()
            Dim own As PrintController = New StandardPrintController()
            document.PrintController = own
            Using preview As New UltraPrintPreviewControl()
                preview.AutoGeneratePreview = False
                preview.Document = document
                Assert.ThrowsAny(Of Exception)(Sub() preview.Print(False))
                Assert.Same(own, document.PrintController)
                Assert.ThrowsAny(Of Exception)(Sub() preview.GeneratePreview(True))
                Assert.Same(own, document.PrintController)
            End Using
        End Sub

#End Region

        <Fact>
        Public Sub ValueList_FindString_WithoutADropDown_MatchesTheStartOfAnItemsText()
            Dim vl As ValueList = MakeList()
            ' As on the drop-down's list, the text need only begin an item's text, in any case.
            Assert.Equal(2, vl.FindString("ban"))
            Assert.Equal(-1, vl.FindString("nana"))
        End Sub

    End Class

End Namespace
