' Holds fixed guidance messages that tell a caller which member, property or control to use
' instead of an older one. The strings are Friend, so only code in the same assembly can read
' them. Because they are Const, they are fixed at compile time and copied into each place that
' uses them.
Namespace DevExpress.XtraEditors.Repository

    Friend Class ObsoleteText
        Friend Const SRObsoleteEditorsRepository As String = "You should use the 'RepositoryItems' or 'ExternalRepository' property"
        ''' <summary>
        ''' Unlike most messages here, this one asks the caller to shorten the call path instead of
        ''' switching to another member.
        ''' </summary>
        Friend Const SRObsoletePropertiesText As String = "You should remove the 'Properties.' string from the call!"
        Friend Const SRObsoleteComboBox As String = "You should use the 'ComboBoxEdit' control instead of 'ComboBox'"

        Friend Const SRObsoleteProgressBar As String = "You should use the 'ProgressBarControl' control instead of 'ProgressBar'"
        Friend Const SRObsoletePickValue As String = "You should use the EditValue property"

        Friend Const SRObsoletePickImage As String = "You should use the 'ImageComboBoxEdit' control instead of 'PickImage'"
        Friend Const SRObsoletePickImageRepository As String = "You should use the 'RepositoryItemImageComboBox' control instead of 'RepositoryItemImageComboBox'"
        Friend Const SRObsoletePickImageItem As String = "You should use the 'ImageComboBoxItem' control instead of 'ImageComboBoxItem'"

        Friend Const SRObsoleteButtonsBorderStyle As String = "You should use 'ButtonsStyle' properties"

        ''' <summary>
        ''' This and the next message also ask for part of the call to be removed.
        ''' </summary>
        Friend Const SRObsoleteLookUpData As String = "You should remove the 'LookUpData.' string from the call!"
        Friend Const SRObsoleteLookUpKeyValue As String = "You should remove the 'KeyValue' string from the call!"
        ''' <summary>
        ''' Each of these three names the property that takes over an older look-up setting.
        ''' </summary>
        Friend Const SRObsoleteLookUpKeyField As String = "You should use the ValueMember property"
        Friend Const SRObsoleteLookUpDisplayField As String = "You should use the DisplayMember property"
        Friend Const SRObsoleteLookUpNullString As String = "You should use the NullText property"
    End Class
End Namespace
