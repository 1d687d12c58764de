Namespace Infragistics.Win
    Partial Friend Module SR

        '''<summary>
        '''  Looks up a localized string similar to Another control is documented by this tool..
        '''</summary>
        Public ReadOnly Property LD_ControlExplorerBar_RefPage_Tooltip() As String
            Get
                Return ResourceManager.GetString("LD_ControlExplorerBar_RefPage_Tooltip", resourceCulture)
            End Get
        End Property

    End Module
End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    Partial Friend Module SR

        '''<summary>
        '''  Looks up a localized string similar to Any item which is displayed when the form is displayed will be displayed in the designer as well..
        '''</summary>
        Public ReadOnly Property LD__RuntimeItemsDisplayed_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LD__RuntimeItemsDisplayed_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add.
        '''</summary>
        Public ReadOnly Property LD__Verb_Add_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LD__Verb_Add_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit....
        '''</summary>
        Public ReadOnly Property LD__Verb_Edit_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LD__Verb_Edit_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invoke toolbars customization dialog..
        '''</summary>
        Public ReadOnly Property LD__Verb_Tooltip_Customize_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LD__Verb_Tooltip_Customize_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invoke the editor that allows one to modify the options provided by the WebOutlookBar control..
        '''</summary>
        Public ReadOnly Property LD__webOutlookBarOptions_Designer_Options() As String
            Get
                Return ResourceManager.GetString("LD__webOutlookBarOptions_Designer_Options", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add.
        '''</summary>
        Public ReadOnly Property LE__BehaviorToolbarsManager_2_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LE__BehaviorToolbarsManager_2_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to (custom).
        '''</summary>
        Public ReadOnly Property LE__PropertyValue_8_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LE__PropertyValue_8_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ultra ToolbarsManager.
        '''</summary>
        Public ReadOnly Property LE__Verb_Edit_4_BehaviorToolbarsManager() As String
            Get
                Return ResourceManager.GetString("LE__Verb_Edit_4_BehaviorToolbarsManager", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
