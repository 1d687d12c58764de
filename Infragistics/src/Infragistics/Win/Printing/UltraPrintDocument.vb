#Region "Imports"

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization
Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win.Printing

   ''' <summary>
   ''' A Component to customize a <see cref="System.Drawing.Printing.PrintDocument"/>
   ''' </summary>
   ''' <remarks>
   ''' <p class="body">This Component
   ''' overrides the Standard print processing of a <see cref="PrintDocument"/> such that
   ''' headers, footers and other objects can be drawn on printed pages.
   ''' </p>
   ''' <p class="note">To modify the Page object itself drawing is done within the PagePrinting 
   ''' or PagePrinted events of the UltraPrintDocument.</p>
   ''' <p class="body">
   ''' Please see <see cref="PageSection.HasBackColor">Page</see>, 
   ''' <see cref="HeaderFooterPageSection.HasBackColor">Header</see>, 
   ''' <see cref="HeaderFooterPageSection.HasBackColor">Footer</see>, and 
   ''' <see cref="PageSection.HasBackColor">PageBody</see> sections
   ''' of the UltraPrintDocument, or the StringElement object in
   ''' the Events you are interested in drawing your own object on.
   ''' </p>
   ''' <p class="body">
   ''' Please see the <see cref="Win.Printing.HeaderFooterPageSection"/>, 
   ''' the <see cref="PageSection"/>, 
   ''' the <see cref="Win.Printing.PageArea"/>,
   ''' <see cref="Win.Printing.StringElement"/>, and
   ''' <see cref="Win.Printing.ImageElement"/> 
   ''' for more information on the objects programattically.
   ''' </p>
   ''' <p class="body">The following Events of the document happen in order, for the first page:</p>
   ''' <list type="bullet">
   ''' <item>Printing</item>
   ''' <item>PrintingDocument</item>
   ''' <item>QueryPageSettings</item>
   ''' <item>PagePrinting</item>
   ''' <item>HeaderPrinting</item>
   ''' <item>HeaderPrinted</item>
   ''' <item>FooterPrinting</item>
   ''' <item>FooterPrinted</item>
   ''' <item>PageBodyPrinting</item>
   ''' <item>PageBodyPrinted</item>
   ''' <item>PagePrinted</item>
   ''' <item>QueryPageSettings</item>
   ''' <item><p>For Each page that follows:</p></item>
   ''' <list type="bullet">
   ''' <item>PagePrinting</item>
   ''' <item>HeaderPrinting</item>
   ''' <item>HeaderPrinted</item>
   ''' <item>FooterPrinting</item>
   ''' <item>FooterPrinted</item>
   ''' <item>PageBodyPrinting</item>
   ''' <item>PageBodyPrinted</item>
   ''' <item>PagePrinted</item>
   ''' <item>QueryPageSettings</item>
   ''' </list>
   ''' <item>Printed</item>
   ''' <item>EndPrint</item>
   ''' </list>
   ''' </remarks>
   <ToolboxBitmap(GetType(UltraPrintDocument)), Designer(GetType(Infragistics.Shared.UltraComponentDesigner), GetType(System.ComponentModel.Design.IDesigner)), DefaultEvent("PagePrinting")> _
   Public Class UltraPrintDocument
      Inherits System.Drawing.Printing.PrintDocument
      Implements IUltraLicensedComponent

      Private Const NoCurrentPageNumber As Integer = -1

      Friend Const PageNumberToken As String = "[Page #]"
      Friend Const DatePrintedToken As String = "[Date Printed]"
      Friend Const UserNameToken As String = "[User Name]"
      Friend Const TimePrintedToken As String = "[Time Printed]"
      Friend Const UltraGridStylePageNumberToken As String = "<#>"

#Region "Member Variables"

      Private _page As PageSection
      Private _pageBody As PageSection
      Private _header As HeaderFooterPageSection
      Private _footer As HeaderFooterPageSection
      Private _container As IContainer
      Private printColorKind As ColorRenderMode
      Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler
      Private appearanceHolder As AppearanceHolder
#End Region

#Region "Events"
      Private Shared ReadOnly EVENT_PROPERTYCHANGED As New Object
      Private Shared ReadOnly EVENT_PAGEPRINTING As New Object
      Private Shared ReadOnly EVENT_PAGEPRINTED As New Object
      Private Shared ReadOnly EVENT_PAGEBODYPRINTING As New Object
      Private Shared ReadOnly EVENT_PAGEBODYPRINTED As New Object
      Private Shared ReadOnly EVENT_PAGEHEADERPRINTING As New Object
      Private Shared ReadOnly EVENT_PAGEHEADERPRINTED As New Object
      Private Shared ReadOnly EVENT_PAGEFOOTERPRINTING As New Object
      Private Shared ReadOnly EVENT_PAGEFOOTERPRINTED As New Object

#End Region

      Public Sub New()
         Me.New(Nothing)
      End Sub
      Public Sub New(ByVal container As IContainer)
         Try
            Me._license = TryCast(LicenseManager.Validate(GetType(UltraPrintDocument), Me), UltraLicense)
         Catch ex As System.IO.FileNotFoundException
         End Try

         Me._container = container

         If Not (Me._container Is Nothing) Then
            Me._container.Add(Me)
         End If
      End Sub

#Region "Properties"
      ''' <summary>
      ''' Returns the number of the page currently being printed. The value
      ''' can't be changed but it does change internally.
      ''' </summary>
      <Browsable(False), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property PageNumber() As Integer
         Get
            Return Me._pageNumber
         End Get
      End Property

      ''' <summary>
      ''' Returns True if the document is in the
      ''' process of printing.
      ''' </summary>
      <Browsable(False), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property IsPrinting() As Boolean
         Get
            Return Me._isPrinting
         End Get
      End Property


      ''' <summary>
      ''' Gets/sets an object that holds the main area to be received by the 
      ''' PageBody, Footer, and Header objects.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_UltraPrintDocument_P_Page"), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
      Public ReadOnly Property Page() As PageSection
         Get
            If Not Me._page Is Nothing Then
               Return Me._page
            Else

               Me._page = New PageSection(Me)
               AddHandler Me._page.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._page
         End Get
      End Property

      ''' <summary>
      ''' Returns true if the object should be persisted or cleared.
      ''' </summary>
      ''' <returns>True if the page should be persisted.</returns>
      Protected Function ShouldSerializePage() As Boolean

         ' sub-objects return false if they are in their virgin state
         ' and do not need persisted.
         '
         Return Me._page IsNot Nothing AndAlso Me._page.ShouldSerialize
      End Function

      ''' <summary>
      ''' Resets the page object to it's virgin state.
      ''' </summary>
      Public Sub ResetPage()

         If Not Me._page Is Nothing Then
            Me._page.Reset()
         End If
      End Sub

      ''' <summary>
      ''' Gets/sets an Object that represents the Header.
      ''' </summary>
      ''' <remarks>Use this Object to create and/or draw on a Header that will appear
      ''' at the top of pages that are printed.</remarks>	    
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_UltraPrintDocument_P_Header"), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
      Public ReadOnly Property Header() As HeaderFooterPageSection
         Get
            If Not Me._header Is Nothing Then
               Return Me._header
            Else

               Me._header = New HeaderFooterPageSection(Me, True)
               AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._header
         End Get
      End Property

      ''' <summary>
      ''' Returns true if the object should be persisted or cleared.
      ''' </summary>
      ''' <returns>True if the page should be persisted.</returns>
      Protected Function ShouldSerializeHeader() As Boolean

         ' sub-objects return false if they are in their virgin state
         ' and do not need persisted.
         '
         Return Me._header IsNot Nothing AndAlso Me._header.ShouldSerialize
      End Function

      ''' <summary>
      ''' Resets the Header object to it's virgin state.
      ''' </summary>
      Public Sub ResetHeader()

         If Not Me._header Is Nothing Then
            Me._header.Reset()
         End If
      End Sub

      ''' <summary>
      ''' Gets/sets an Object that represents the Footer.
      ''' </summary>
      ''' <remarks>Use this Object to create and/or draw on a Footer that will 
      ''' appear at the bottom of pages that are printed.</remarks>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_UltraPrintDocument_P_Footer"), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
      Public ReadOnly Property Footer() As HeaderFooterPageSection
         Get
            If Not Me._footer Is Nothing Then
               Return Me._footer
            Else

               Me._footer = New HeaderFooterPageSection(Me, False)
               AddHandler Me._footer.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._footer
         End Get
      End Property

      ''' <summary>
      ''' Returns true if the object should be persisted or cleared.
      ''' </summary>
      ''' <returns>True if the page should be persisted.</returns>
      Protected Function ShouldSerializeFooter() As Boolean

         ' sub-objects return false if they are in their virgin state
         ' and do not need persisted.
         '
         Return Me._footer IsNot Nothing AndAlso Me._footer.ShouldSerialize
      End Function

      ''' <summary>
      ''' Reset Resets the Footer object to it's virgin state.
      ''' </summary>
      Public Sub ResetFooter()

         If Not Me._footer Is Nothing Then
            Me._footer.Reset()
         End If
      End Sub

      ''' <summary>
      ''' Gets an Object that represents the PageBody, which is the main area of the
      ''' page. Use this Object to create and/or draw on the PageBody.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_UltraPrintDocument_P_PageBody"), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
      Public ReadOnly Property PageBody() As PageSection
         Get
            If Not Me._pageBody Is Nothing Then
               Return Me._pageBody
            Else

               Me._pageBody = New PageSection(Me)
               AddHandler Me._pageBody.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._pageBody
         End Get
      End Property

      ''' <summary>
      ''' Returns true if the object should be persisted or cleared.
      ''' </summary>
      ''' <returns>True if the page should be persisted.</returns>
      Protected Function ShouldSerializePageBody() As Boolean

         ' sub-objects return false if they are in their virgin state
         ' and do not need persisted.
         '
         Return Me._pageBody IsNot Nothing AndAlso Me._pageBody.ShouldSerialize
      End Function

      ''' <summary>
      ''' Resets the PageBody object to it's virgin state.
      ''' </summary>
      Public Sub ResetPageBody()

         If Not Me._pageBody Is Nothing Then
            Me._pageBody.Reset()
         End If
      End Sub
      ''' <summary>
      ''' Gets a <see cref="DateTime"/> set to the time printing started.
      ''' </summary>
      Friend ReadOnly Property PrintStartTime() As DateTime
         Get
            Return Me._printStartTime
         End Get
      End Property

      ''' <summary>
      ''' Gets/sets the color rendering for printing. Use this to print all graphical
      ''' elements and images in a color mode that is different than what is on the
      ''' screen. This can be useful when printing to a black and white printer.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_UltraPrintDocument_P_PrintColorStyle"), _
       DefaultValue(ColorRenderMode.Color)> _
      Public Property PrintColorStyle() As ColorRenderMode
         Get
            Return Me.printColorKind
         End Get

         Set(ByVal Value As ColorRenderMode)
            If Value = Me.printColorKind Then
               Return
            End If

            If Not [Enum].IsDefined(GetType(ColorRenderMode), Value) Then
               Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(ColorRenderMode))
            End If

            Me.printColorKind = Value

            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.PrintColorStyle, Nothing)
         End Set
      End Property

      Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
         Get
            If Me._subObjectPropChangeHandler Is Nothing Then
               Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
            End If

            Return Me._subObjectPropChangeHandler
         End Get
      End Property

      <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraPrintDocument_P_Appearance"), _
          DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
      Public Property Appearance() As AppearanceBase
         Get
            If Me.appearanceHolder Is Nothing Then
               Me.CreateAppearanceHolder(Me.appearanceHolder)
            End If

            Return Me.appearanceHolder.Appearance
         End Get
         Set(ByVal Value As AppearanceBase)
            Me.SetAppearanceHolder(Me.appearanceHolder, Value)
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance, Nothing)
         End Set
      End Property

      <Browsable(False), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property HasAppearance() As Boolean
         Get
            Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
         End Get
      End Property

      Protected Function ShouldSerializeAppearance() As Boolean
         Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.ShouldSerialize
      End Function

      Public Sub ResetAppearance()

         If Me.HasAppearance Then
            Me.appearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance, Nothing)
         End If
      End Sub
      ''' <summary>
      ''' For framework code use only
      ''' </summary>
      Friend ReadOnly Property InternalSupportsVariableSectionSize() As Boolean
         Get
            Return Me.SupportsVariableSectionSize
         End Get
      End Property

      ''' <summary>
      ''' Indicates whether derived classes use sections of variable (and dynamic) sizes
      ''' </summary>
      ''' <remarks>The default implemetation always returns true. If a derived class always uses sections of 
      ''' fixed sizes (and does not support relative size) then it should return false for this property</remarks>
      Protected Overridable ReadOnly Property SupportsVariableSectionSize() As Boolean
         Get
            Return True
         End Get
      End Property

      Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
         If propChangeInfo.Source Is Me._pageBody Then
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.PageBody, propChangeInfo)
            Return
         End If

         If propChangeInfo.Source Is Me._footer Then
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Footer, propChangeInfo)
            Return
         End If

         If propChangeInfo.Source Is Me._header Then
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Header, propChangeInfo)
            Return
         End If

         If propChangeInfo.Source Is Me._page Then
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Page, propChangeInfo)
            Return
         End If

         If Me.appearanceHolder IsNot Nothing AndAlso propChangeInfo.Source Is Me.appearanceHolder Then
            Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance, propChangeInfo)
            Return
         End If
      End Sub

      Protected Sub NotifyDesignEnvironmentOfChange()

         If Not Me.DesignMode Then
            Return
         End If

         Try
            Dim changeSvr As System.ComponentModel.Design.IComponentChangeService = TryCast(Me.GetService(GetType(System.ComponentModel.Design.IComponentChangeService)), System.ComponentModel.Design.IComponentChangeService)

            If changeSvr IsNot Nothing Then
               changeSvr.OnComponentChanging(Me, Nothing)
               changeSvr.OnComponentChanged(Me, Nothing, Nothing, Nothing)
            End If
         Catch
         End Try
      End Sub

      <EditorBrowsable(EditorBrowsableState.Advanced)> _
      Protected Sub NotifyPropChange(ByVal propId As [Enum])
         Me.NotifyPropChange(propId, Nothing)
      End Sub

      <EditorBrowsable(EditorBrowsableState.Advanced)> _
      Protected Sub NotifyPropChange(ByVal propId As [Enum], ByVal trigger As PropChangeInfo)
         Me.OnPropertyChanged(New PropertyChangedEventArgs(New PropChangeInfo(Me, propId, trigger)))
      End Sub

#End Region

#Region "State Variables"
      Private _printStartTime As DateTime = DateTime.MinValue
      Private _isPrinting As Boolean = False
      Private _pageNumber As Integer = NoCurrentPageNumber
      Private _license As UltraLicense = Nothing
      Private isInOnBeginPrint As Boolean = False

#End Region

#Region "Base class overrides"

#Region "Event raisers"
      Private Sub OnPrintStarted()
         Me._printStartTime = DateTime.Now
         Me._pageNumber = 0
         Me._isPrinting = True
      End Sub
      ''' <summary>
      ''' Resets printing status after printing has ended..
      ''' </summary>
      Protected Overridable Sub OnPrintEnded()
         Me._isPrinting = False
         Me._pageNumber = NoCurrentPageNumber
         Me._printStartTime = DateTime.MinValue
      End Sub

      Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
         Me.NotifyDesignEnvironmentOfChange()

         Dim handler As PropertyChangedEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PROPERTYCHANGED), PropertyChangedEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPagePrinting(ByVal e As PagePrintingEventArgs)
         Dim handler As PagePrintingEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEPRINTING), PagePrintingEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPagePrinted(ByVal e As PagePrintedEventArgs)
         Dim handler As PagePrintedEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEPRINTED), PagePrintedEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageBodyPrinting(ByVal e As PageBodyPrintingEventArgs)
         Dim handler As PageBodyPrintingEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEBODYPRINTING), PageBodyPrintingEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageBodyPrinted(ByVal e As PageBodyPrintedEventArgs)
         Dim handler As PageBodyPrintedEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEBODYPRINTED), PageBodyPrintedEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageHeaderPrinting(ByVal e As HeaderFooterPrintingEventArgs)
         Dim handler As HeaderFooterPrintingEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEHEADERPRINTING), HeaderFooterPrintingEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageHeaderPrinted(ByVal e As HeaderFooterPrintedEventArgs)
         Dim handler As HeaderFooterPrintedEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEHEADERPRINTED), HeaderFooterPrintedEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageFooterPrinting(ByVal e As HeaderFooterPrintingEventArgs)
         Dim handler As HeaderFooterPrintingEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEFOOTERPRINTING), HeaderFooterPrintingEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub

      Protected Overridable Sub OnPageFooterPrinted(ByVal e As HeaderFooterPrintedEventArgs)
         Dim handler As HeaderFooterPrintedEventHandler = DirectCast(Me.Events(UltraPrintDocument.EVENT_PAGEFOOTERPRINTED), HeaderFooterPrintedEventHandler)
         If handler IsNot Nothing Then
            handler(Me, e)
         End If
      End Sub
      Protected Overridable Sub OnPrintPageBody(ByVal e As PrintPageEventArgs)
         Me.RaisePrintPage(e)
      End Sub
      Private Sub RaisePrintPage(ByVal e As PrintPageEventArgs)
         MyBase.OnPrintPage(e)
      End Sub

#End Region


      Private Sub CreateAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
         If appearanceHolder Is Nothing Then
            appearanceHolder = New AppearanceHolder
            AddHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
         End If
      End Sub

      Private Sub SetAppearanceHolder(ByRef appearanceHolder As AppearanceHolder, ByVal value As AppearanceBase)
         If appearanceHolder Is Nothing OrElse Not appearanceHolder.HasAppearance OrElse value IsNot appearanceHolder.Appearance Then
            If appearanceHolder Is Nothing Then
               Me.CreateAppearanceHolder(appearanceHolder)
            End If

            appearanceHolder.Appearance = value
         End If
      End Sub

      ''' <summary>
      '''   Loads the properties for the UltraPrintDocument from the persistence file/stream in binary 
      ''' </summary>
      ''' <param name="stream">Persistence stream in binary format </param>
      Public Sub LoadFromBinary(ByVal stream As Stream)
         Me.Load(stream, False)
      End Sub


      ''' <summary>
      '''   Loads the properties for the UltraPrintDocument from the persistence file 
      ''' </summary>
      ''' <param name="filename">Name of the persistence file </param>
      Public Sub LoadFromBinary(ByVal filename As String)
         Dim stream As System.IO.FileStream = New System.IO.FileStream(filename, FileMode.Open, FileAccess.Read)
         Try
            Me.Load(stream, False)
         Finally
            stream.Close()
         End Try
      End Sub


      ''' <summary>
      '''   Loads the properties for the UltraPrintDocument from the persistence file/stream in xml format
      ''' </summary>
      ''' <param name="stream">Persistence stream in xml format </param>
      Public Sub LoadFromXml(ByVal stream As Stream)
         Me.Load(stream, True)
      End Sub

      ''' <summary>
      '''   Loads the properties for the UltraPrintDocument from the persistence file 
      ''' </summary>
      ''' <param name="filename">Name of the persistence file </param>
      Public Sub LoadFromXml(ByVal filename As String)
         Dim stream As System.IO.FileStream = New System.IO.FileStream(filename, FileMode.Open, FileAccess.Read)
         Try
            Me.Load(stream, True)
         Finally
            stream.Close()
         End Try
      End Sub

      ''' <summary>
      '''   Saves the properties for the UltraPrintDocument to the persistence file/stream in binary 
      ''' </summary>
      ''' <param name="stream">Persistence stream in binary format </param>
      Public Sub SaveAsBinary(ByVal stream As Stream)
         Me.Save(stream, False)
      End Sub


      ''' <summary>
      '''   Saves the properties for the UltraPrintDocument to the persistence file 
      ''' </summary>
      ''' <param name="filename">Name of the persistence file </param>
      Public Sub SaveAsBinary(ByVal filename As String)
         Dim stream As System.IO.FileStream = New System.IO.FileStream(filename, FileMode.Create, FileAccess.Write)
         Try
            Me.Save(stream, False)
         Finally
            stream.Close()
         End Try
      End Sub


      ''' <summary>
      '''   Saves the properties for the UltraPrintDocument to the persistence file/stream in xml format
      ''' </summary>
      ''' <param name="stream">Persistence stream in xml format </param>
      Public Sub SaveAsXml(ByVal stream As Stream)
         Me.Save(stream, True)
      End Sub

      ''' <summary>
      '''   Saves the properties for the UltraPrintDocument to the persistence file 
      ''' </summary>
      ''' <param name="filename">Name of the persistence file </param>
      Public Sub SaveAsXml(ByVal filename As String)
         Dim stream As System.IO.FileStream = New System.IO.FileStream(filename, FileMode.Create, FileAccess.Write)
         Try
            Me.Save(stream, True)
         Finally
            stream.Close()
         End Try
      End Sub


      Private Sub Save(ByVal stream As Stream, ByVal xml As Boolean)

         If stream Is Nothing Then
            Throw New ArgumentNullException()
         End If

         Dim formatter As System.Runtime.Serialization.IFormatter = Me.CreateFormatter(xml)

         Dim streamer As New Infragistics.Shared.Serialization.ObjectStreamer("Infragistics.Win", 25)

         Me.GetObjectData(streamer)

         formatter.Serialize(stream, streamer)
      End Sub
      Private Function CreateFormatter(ByVal xml As Boolean) As System.Runtime.Serialization.IFormatter
         If xml Then
            Dim xmlFormatter As SoapFormatter = New SoapFormatter

            xmlFormatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

            Return xmlFormatter
         Else
            Dim binaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

            binaryFormatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

            Return binaryFormatter
         End If
      End Function

      Private Sub Load(ByVal stream As Stream, ByVal xml As Boolean)

         If stream Is Nothing Then
            Throw New ArgumentNullException()
         End If

         Dim formatter As System.Runtime.Serialization.IFormatter = Me.CreateFormatter(xml)

         formatter.Binder = New Infragistics.Win.Serialization.Binder

         Dim streamer As Infragistics.Shared.Serialization.ObjectStreamer = TryCast(formatter.Deserialize(stream), Infragistics.Shared.Serialization.ObjectStreamer)

         Me.InitializeFrom(streamer)
      End Sub

      Private Sub InitializeFrom(ByVal streamer As Infragistics.Shared.Serialization.ObjectStreamer)
         ' first clear existing props
         '
         Me.Reset(True)

         Dim entry As DictionaryEntry
         For Each entry In streamer.Dictionary
            If TypeOf entry.Value Is SerializationEntry Then
               Me.DeserializeProperty(DirectCast(entry.Value, SerializationEntry))
            End If
         Next entry
      End Sub
      Protected Overridable Sub GetObjectData(ByVal streamer As Infragistics.Shared.Serialization.ObjectStreamer)

         Dim dictionary As IDictionary = streamer.Dictionary

         ' The following properties need to be preserved. Add each one
         ' that differs from its default to the dictionary.
         '
         If Me.PrintColorStyle <> ColorRenderMode.Color Then
            dictionary.Add("PrintColorStyle", Me.PrintColorStyle)
         End If

         If Me.ShouldSerializeAppearance Then
            dictionary.Add("Appearance", Me.appearanceHolder)
         End If

         If Me.ShouldSerializeFooter Then
            dictionary.Add("Footer", Me.Footer)
         End If

         If Me.ShouldSerializeHeader Then
            dictionary.Add("Header", Me.Header)
         End If

         If Me.ShouldSerializePage Then
            dictionary.Add("Page", Me.Page)
         End If

         If Me.ShouldSerializePageBody Then
            dictionary.Add("PageBody", Me.PageBody)
         End If
      End Sub

      Protected Overridable Sub DeserializeProperty(ByVal entry As SerializationEntry)
         Select Case entry.Name
            Case "PrintColorStyle"
               Me.printColorKind = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColorRenderMode), Me.printColorKind), ColorRenderMode)
               Exit Sub
            Case "Appearance"
               Dim appHolder As AppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceHolder), AppearanceHolder)
               If Me.appearanceHolder Is Nothing Then
                  Me.appearanceHolder = appHolder
                  If Me.appearanceHolder IsNot Nothing Then
                     AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                  End If
               Else
                  Me.appearanceHolder.InitializeFrom(appHolder)
               End If
               Exit Sub
            Case "Page"
               Dim ps As PageSection = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(PageSection), Nothing), PageSection)

               Me.Page.InitializeFrom(ps)
               Exit Sub
            Case "PageBody"
               Dim ps As PageSection = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(PageSection), Nothing), PageSection)

               Me.PageBody.InitializeFrom(ps)
               Exit Sub
            Case "Header"
               Dim hfps As HeaderFooterPageSection = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(HeaderFooterPageSection), Nothing), HeaderFooterPageSection)

               Me.Header.InitializeFrom(hfps)
               Exit Sub
            Case "Footer"
               Dim hfps As HeaderFooterPageSection = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(HeaderFooterPageSection), Nothing), HeaderFooterPageSection)

               Me.Footer.InitializeFrom(hfps)
               Exit Sub
         End Select
      End Sub

      Public Sub Reset()
         Me.Reset(False)
      End Sub

      Public Overridable Sub Reset(ByVal deserializing As Boolean)
         ' remember when adding props make sure you
         ' sync up ShouldSerializeXXX methods in
         ' the property grid. Or if there are no longer
         ' props that you remove remove ShouldSerializeXXX
         '

         Me.printColorKind = ColorRenderMode.Color

         Me.ResetAppearance()
         Me.ResetFooter()
         Me.ResetHeader()
         Me.ResetPage()
         Me.ResetPageBody()
      End Sub
      Friend Sub VerifyPageSectionSizeChangeSupported()
         If Me.IsPrinting AndAlso Not Me.SupportsVariableSectionSize Then
            If Not Me.isInOnBeginPrint Then
               Throw New InvalidOperationException(SR.GetString("LE_PageSectionSizeChangeNotAllowed"))
            End If
         End If
      End Sub

#End Region

      ''' <summary>
      ''' Calculates the Size of the <b>page body</b> that can be printed within the section that represents the markers for cropped printing
      ''' </summary>
      ''' <param name="availableSize">The size of the area available for text and image printing within the marker area</param>
      ''' <remarks>For internal use only.</remarks>
      Protected Function CalculatePageBodyArea(ByVal availableSize As Size) As Size

         Dim markerArea As New Rectangle(Point.Empty, availableSize)

         Dim areaWithinBorders As Rectangle = Me.Page.GetSectionArea(markerArea, PageSectionArea.WithinBorders)

         ' Drawing of images and text is drawn within the padding
         '
         Dim headerBounds As Rectangle
         Dim footerBounds As Rectangle

         Using g As Graphics = Me.PrinterSettings.CreateMeasurementGraphics()
            ' Allocate the top portion of the page for header
            '
            headerBounds = Me.Header.CalculateSectionRect(areaWithinBorders, g)
            areaWithinBorders.Height -= headerBounds.Height
            areaWithinBorders.Y += headerBounds.Height

            ' Allocate the bottom portion of the page for footer
            '
            footerBounds = Me.Footer.CalculateSectionRect(areaWithinBorders, g)
            areaWithinBorders.Height -= footerBounds.Height

            ' The area that remains will be for the pagebody
            Return Me.PageBody.GetSectionArea(areaWithinBorders, PageSectionArea.WithinPadding).Size
         End Using ' g
      End Function

#Region "Events"

      ''' <summary>
      ''' Fires the PropertyChanged event
      ''' </summary>
      <LocalizedDescription("LD_UltraPrintDocument_E_PropertyChanged")> _
      Public Custom Event PropertyChanged As PropertyChangedEventHandler
         AddHandler(ByVal Value As PropertyChangedEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PROPERTYCHANGED, Value)
         End AddHandler
         RemoveHandler(ByVal Value As PropertyChangedEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PROPERTYCHANGED, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As PropertyChangedEventArgs)
         End RaiseEvent
      End Event


      ''' <summary>
      ''' Fires the PagePrinting event
      ''' </summary>
      <LocalizedDescription("LD_UltraPrintDocument_E_PagePrinting")> _
      Public Custom Event PagePrinting As PagePrintingEventHandler
         AddHandler(ByVal Value As PagePrintingEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEPRINTING, Value)
         End AddHandler
         RemoveHandler(ByVal Value As PagePrintingEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEPRINTING, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As PagePrintingEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PagePrinted")> _
      Public Custom Event PagePrinted As PagePrintedEventHandler
         AddHandler(ByVal Value As PagePrintedEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEPRINTED, Value)
         End AddHandler
         RemoveHandler(ByVal Value As PagePrintedEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEPRINTED, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As PagePrintedEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageBodyPrinting")> _
      Public Custom Event PageBodyPrinting As PageBodyPrintingEventHandler
         AddHandler(ByVal Value As PageBodyPrintingEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEBODYPRINTING, Value)
         End AddHandler
         RemoveHandler(ByVal Value As PageBodyPrintingEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEBODYPRINTING, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As PageBodyPrintingEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageBodyPrinted")> _
      Public Custom Event PageBodyPrinted As PageBodyPrintedEventHandler
         AddHandler(ByVal Value As PageBodyPrintedEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEBODYPRINTED, Value)
         End AddHandler
         RemoveHandler(ByVal Value As PageBodyPrintedEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEBODYPRINTED, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As PageBodyPrintedEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageHeaderPrinting")> _
      Public Custom Event PageHeaderPrinting As HeaderFooterPrintingEventHandler
         AddHandler(ByVal Value As HeaderFooterPrintingEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEHEADERPRINTING, Value)
         End AddHandler
         RemoveHandler(ByVal Value As HeaderFooterPrintingEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEHEADERPRINTING, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As HeaderFooterPrintingEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageHeaderPrinted")> _
      Public Custom Event PageHeaderPrinted As HeaderFooterPrintedEventHandler
         AddHandler(ByVal Value As HeaderFooterPrintedEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEHEADERPRINTED, Value)
         End AddHandler
         RemoveHandler(ByVal Value As HeaderFooterPrintedEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEHEADERPRINTED, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As HeaderFooterPrintedEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageFooterPrinting")> _
      Public Custom Event PageFooterPrinting As HeaderFooterPrintingEventHandler
         AddHandler(ByVal Value As HeaderFooterPrintingEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEFOOTERPRINTING, Value)
         End AddHandler
         RemoveHandler(ByVal Value As HeaderFooterPrintingEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEFOOTERPRINTING, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As HeaderFooterPrintingEventArgs)
         End RaiseEvent
      End Event


      <LocalizedDescription("LD_UltraPrintDocument_E_PageFooterPrinted")> _
      Public Custom Event PageFooterPrinted As HeaderFooterPrintedEventHandler
         AddHandler(ByVal Value As HeaderFooterPrintedEventHandler)
            Me.Events.AddHandler(UltraPrintDocument.EVENT_PAGEFOOTERPRINTED, Value)
         End AddHandler
         RemoveHandler(ByVal Value As HeaderFooterPrintedEventHandler)
            Me.Events.RemoveHandler(UltraPrintDocument.EVENT_PAGEFOOTERPRINTED, Value)
         End RemoveHandler
         RaiseEvent(ByVal sender As System.Object, ByVal e As HeaderFooterPrintedEventArgs)
         End RaiseEvent
      End Event

#End Region

#Region "Dispose"

      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing Then
            If Me._license IsNot Nothing Then
               Me._license.Dispose()
               Me._license = Nothing
            End If

            If Me._page IsNot Nothing Then
               RemoveHandler Me._page.SubObjectPropChanged, Me.SubObjectPropChangeHandler

               Me._page.Dispose()
               Me._page = Nothing
            End If

            If Me._pageBody IsNot Nothing Then
               RemoveHandler Me._pageBody.SubObjectPropChanged, Me.SubObjectPropChangeHandler

               Me._pageBody.Dispose()
               Me._pageBody = Nothing
            End If

            If Me._header IsNot Nothing Then
               RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler

               Me._header.Dispose()
               Me._header = Nothing
            End If

            If Me._footer IsNot Nothing Then
               RemoveHandler Me._footer.SubObjectPropChanged, Me.SubObjectPropChangeHandler

               Me._footer.Dispose()
               Me._footer = Nothing
            End If

         End If

         MyBase.Dispose(disposing)
      End Sub

#End Region ' Dispose

#Region "Print Methods"

      ''' <summary>
      ''' The Printing Process happens in this Sequence
      ''' on the base class:  
      ''' QueryPageSettings
      ''' BeginPrinting ( our override calls the public printing event handler)
      ''' PrintPage *Happens for each page of the document in sequence
      ''' EndPrinting
      ''' Printing
      ''' </summary>
      ''' <param name="e">PrintEventArgs</param>
      Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
         Me.OnPrintStarted()
         Dim originalIsInOnBeginPrint As Boolean = Me.isInOnBeginPrint
         Me.isInOnBeginPrint = True
         Try
            MyBase.OnBeginPrint(e)
         Finally
            Me.isInOnBeginPrint = originalIsInOnBeginPrint
         End Try

         If e.Cancel Then
            Me.OnPrintEnded()
         End If
      End Sub
      ''' <summary>
      ''' The Printing Process happens in this Sequence
      ''' on the base class:  
      ''' QueryPageSettings
      ''' BeginPrinting ( our override calls the public printing event handler)
      ''' PrintPage *Happens for each page of the document in sequence
      ''' EndPrinting
      ''' Printing
      ''' </summary>
      ''' <param name="e">PrintEventArgs</param>
      Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
         MyBase.OnEndPrint(e)
         Me.OnPrintEnded()
      End Sub

      Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
         Me._pageNumber += 1

         Dim pagePrintingArgs As PagePrintingEventArgs = New PagePrintingEventArgs(Me, e.Graphics, e.PageSettings, e.MarginBounds, Me.Page)
         Me.OnPagePrinting(pagePrintingArgs)
         If pagePrintingArgs.Cancel Then
            e.Cancel = True

            Return
         End If

         If Not pagePrintingArgs.Handled Then
            Dim pagePrintArea As PageSection = Me.Page
            pagePrintArea.PrintSection(e.Graphics, e.MarginBounds, e.MarginBounds)
         End If


         Dim boundsWithinBorders As Rectangle = Me.Page.GetSectionArea(e.MarginBounds, PageSectionArea.WithinBorders)
         Dim boundsAvailable As Rectangle = Me.Page.GetSectionArea(e.MarginBounds, PageSectionArea.WithinPadding)

         Dim headerPrintingArgs As HeaderFooterPrintingEventArgs = New HeaderFooterPrintingEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.Header)
         Me.OnPageHeaderPrinting(headerPrintingArgs)
         Dim hdrBounds As Rectangle = headerPrintingArgs.RectOverall
         If Not headerPrintingArgs.Handled Then
            Dim headerPrintArea As HeaderFooterPageSection = Me.Header
            headerPrintArea.PrintSection(e.Graphics, hdrBounds, boundsWithinBorders)
         End If
         boundsAvailable.Height -= hdrBounds.Height
         boundsAvailable.Y += hdrBounds.Height

         Dim headerPrintedArgs As HeaderFooterPrintedEventArgs = New HeaderFooterPrintedEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.Header, hdrBounds)
         Me.OnPageHeaderPrinted(headerPrintedArgs)

         Dim footerPrintingArgs As HeaderFooterPrintingEventArgs = New HeaderFooterPrintingEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.Footer)
         Me.OnPageFooterPrinting(footerPrintingArgs)
         Dim ftrBounds As Rectangle = footerPrintingArgs.RectOverall
         If Not footerPrintingArgs.Handled Then
            Dim footerPrintArea As HeaderFooterPageSection = Me.Footer
            footerPrintArea.PrintSection(e.Graphics, ftrBounds, boundsWithinBorders)
         End If
         boundsAvailable.Height -= ftrBounds.Height

         Dim footerPrintedArgs As HeaderFooterPrintedEventArgs = New HeaderFooterPrintedEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.Footer, ftrBounds)
         Me.OnPageFooterPrinted(footerPrintedArgs)

         Dim pageBodyPrintingArgs As PageBodyPrintingEventArgs = New PageBodyPrintingEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.PageBody)
         Me.OnPageBodyPrinting(pageBodyPrintingArgs)
         Dim pgBdyBounds As Rectangle = pageBodyPrintingArgs.RectOverall
         If Not pageBodyPrintingArgs.Handled Then
            Dim pageBodyPrintArea As PageSection = Me.PageBody
            pageBodyPrintArea.PrintSection(e.Graphics, pgBdyBounds, boundsWithinBorders)
         End If

         'OnPrintPage can handle cancellation/repeating of printing and this is not part of the pageBodyPrintingArgs.Handled condition
         If Not pageBodyPrintingArgs.Handled Then
            Dim pbEventArgs As PrintPageEventArgs = e
            Dim pageBodyArea As Rectangle = Me.PageBody.GetSectionArea(pgBdyBounds, PageSectionArea.WithinPadding)
            If pageBodyArea <> e.MarginBounds Then
               pbEventArgs = New PrintPageEventArgs(e.Graphics, pageBodyArea, e.PageBounds, e.PageSettings)
            End If

            Me.OnPrintPageBody(pbEventArgs)
            e.Cancel = pbEventArgs.Cancel
            e.HasMorePages = pbEventArgs.HasMorePages
         End If

         Dim pageBodyPrintedArgs As PageBodyPrintedEventArgs = New PageBodyPrintedEventArgs(Me, e.Graphics, e.PageSettings, boundsAvailable, Me.PageBody)
         Me.OnPageBodyPrinted(pageBodyPrintedArgs)

         Dim pagePrintedArgs As PagePrintedEventArgs = New PagePrintedEventArgs(Me, e.Graphics, e.PageSettings, hdrBounds, ftrBounds, pgBdyBounds)
         pagePrintedArgs.HasMorePages = e.HasMorePages
         pagePrintedArgs.Cancel = e.Cancel
         Me.OnPagePrinted(pagePrintedArgs)
         e.HasMorePages = pagePrintedArgs.HasMorePages
         e.Cancel = pagePrintedArgs.Cancel
      End Sub

      Protected Overrides Sub OnQueryPageSettings(ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs)
         MyBase.OnQueryPageSettings(e)

      End Sub

#End Region

#Region "About"

      <EditorBrowsable(EditorBrowsableState.Never), _
       DesignOnly(True), _
       LocalizedDescription("LD_UltraPrintDocument_P_About"), LocalizedCategory("LC_Design"), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
       Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       ParenthesizePropertyName(True)> _
      Public ReadOnly Property About() As Object
         Get
            Return Nothing
         End Get
      End Property

#End Region ' About

#Region "IUltraLicensedComponent Members"

      Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
         Get
            Return Me._license
         End Get
      End Property

#End Region ' IUltraLicensedComponent Members

   End Class
End Namespace
