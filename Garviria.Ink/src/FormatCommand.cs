namespace Garviria.Ink
{
	/// <summary>
	/// Summary description for FormatCommand.
	/// </summary>
	public class FormatCommand : Command
	{
		public FormatCommand()
        : base()
		{
		}

        /// <summary>
        /// The given format is stored as is and replaces the default one created by the field
        /// initializer.
        /// </summary>
        public FormatCommand(Format format)
        : base()
        {
            fFormat = format;
        }

		#region State Property

        #region State

        #region relationship to Format
        /// <summary>
        /// Does this specified property enabled with the command
        /// </summary>
        /// <param name="formatProperty">Which Format property you want check to make sure is enabled for the command</param>
        public bool IsPropertyEnabled(FormatFlags formatProperty)
        {
            // A property counts as enabled only when every bit of formatProperty is set, so
            // passing several flags ORed together tests all of them; passing a value with no bits
            // always returns true.
            return ((fEnabledFlags & formatProperty) == formatProperty);
        }
        #endregion

        #region State Property
        /// <summary>
        /// Standard State property
        /// </summary>
        /// <value>An arbitrary state that the command's UI could use to save state.</value>
        /// <remarks>
        /// <para>
        /// 	This is useful if you are creating generic commands (normally, for simple
        /// 	types of commands, it is not important to save their state, as the command
        /// 	is likely to always be in the same state, e.g. bold.)
        /// </para>
        /// </remarks>
        public Format State
        {
            get
            {
                return fFormat;
            }
            set
            {
                fFormat = value;
            }
        }
        #endregion
        #region EnabledProperties Property
        /// <summary>
        /// The format properties that are enabled for the command
        /// </summary>
        public FormatFlags EnabledProperties
        {
            get
            {
                return fEnabledFlags;
            }
            set
            {
                fEnabledFlags = value;
            }
        }
        #endregion

        #endregion
		#endregion

        #region private member
        /// <summary>
        /// Defaults to no flags, so every nonzero IsPropertyEnabled query is false until
        /// EnabledProperties is set.
        /// </summary>
        FormatFlags fEnabledFlags;
        /// <summary>
        /// Starts non-null so State can be read from a command built with the parameterless
        /// constructor.
        /// </summary>
        Format fFormat = new Format() ;
        #endregion private member
	}
}
