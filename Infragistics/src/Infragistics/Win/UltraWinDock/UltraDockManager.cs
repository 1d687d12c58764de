#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

using Infragistics.Shared;
using Infragistics.Win;

#endregion Using directives

namespace Infragistics.Win.UltraWinDock
{

	public partial class UltraDockManager : 
		UltraComponentControlManagerBase, 
		IUltraLicensedComponent, 
		ISupportInitialize, 
		System.Runtime.Serialization.ISerializable, 
		System.Runtime.Serialization.IDeserializationCallback,
		IImageListProvider
	{
		#region Public Instance Properties

		#region ActivePane

		/// <summary>
		/// Used to obtain the currently active DockableControlPane
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		 Browsable(false)]
		public DockableControlPane ActivePane
		{
			get
			{
				// Reading the property may trigger an active-pane check when nothing is cached, so
				// a getter call can update the cached pane as a side effect.
				if (this.activePane == null)
					this.NotifyPossibleActivePaneChange();

				return this.activePane;
			}
		}

		#endregion ActivePane
		
		#region AutoHideDelay
		/// <summary>
		/// Used to get and set the delay in milleseconds before a pane is unpinned when
		/// a pane auto hides.
		/// </summary>
		[LocalizedCategory("LC_Behavior"),
		LocalizedDescription("LD_UltraDockManager_P_AutoHideDelay"),
		DefaultValue(500)]
		public int AutoHideDelay
		{
			get { return this.autoHideDelay; }
			set
			{
				if( value != this.autoHideDelay )
				{
					// Make sure the delay doesn't go below 0
					//
					this.autoHideDelay = Math.Max(0, value);

					this.NotifyPropChange(PropertyIds.AutoHideDelay );
				}
			}
		}
		#endregion AutoHideDelay

		#region BorderStyleUnpinnedTabArea

		/// <summary>
		/// Returns or sets the border style of the unpinned tab area
		/// </summary> 
		[LocalizedDescription("LD_UltraDockManager_P_BorderStyleUnpinnedTabArea")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(UIElementBorderStyle.Default)] 
		public UIElementBorderStyle BorderStyleUnpinnedTabArea
		{
			get { return this.borderStyleUnpinnedTabArea; }
			set
			{
				if (this.borderStyleUnpinnedTabArea != value)
				{
					// make sure we have a valid value
					if (!Enum.IsDefined(typeof(UIElementBorderStyle), value))
						throw new InvalidEnumArgumentException("value", (int)value, typeof(UIElementBorderStyle));

					this.borderStyleUnpinnedTabArea = value;

					this.InvalidateUnpinnedTabAreas(true, true);

					this.NotifyPropChange( PropertyIds.BorderStyleUnpinnedTabArea );
				}
			}
		}

		/// <summary>
		/// Returns the resolved BorderStyleUnpinnedTabArea;
		/// </summary> 
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UIElementBorderStyle BorderStyleUnpinnedTabAreaResolved
		{
			get 
			{
				UIElementBorderStyle borderStyle = this.borderStyleUnpinnedTabArea;

				// Default resolves to None for the unpinned tab area, and the result is then
				// adjusted for FlatMode.
				if (borderStyle == UIElementBorderStyle.Default)
					borderStyle = UIElementBorderStyle.None;

				return Infragistics.Win.DrawUtility.AdjustBorderStyle(borderStyle, this.FlatMode);
			}
		}


		#endregion BorderStyleUnpinnedTabArea

		#region BorderStyleSplitterBars

		/// <summary>
		/// Returns or sets the border style of the group splitter bars.
		/// </summary> 
		[LocalizedDescription("LD_UltraDockManager_P_BorderStyleSplitterBars")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(UIElementBorderStyle.Default)] 
		public UIElementBorderStyle BorderStyleSplitterBars
		{
			get { return this.borderStyleSplitterBars; }
			set
			{
				if (this.borderStyleSplitterBars != value)
				{
					// make sure we have a valid value
					if (!Enum.IsDefined(typeof(UIElementBorderStyle), value))
						throw new InvalidEnumArgumentException("value", (int)value, typeof(UIElementBorderStyle));

					this.borderStyleSplitterBars = value;

					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.BorderStyleSplitterBars);
				}
			}
		}

		/// <summary>
		/// Returns the resolved BorderStyleSplitterBars.
		/// </summary> 
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UIElementBorderStyle BorderStyleSplitterBarsResolved
		{
			get
			{
				UIElementBorderStyle borderStyle = this.borderStyleSplitterBars;

				// Default resolves by window style. Office2003 gives Solid, and VisualStudio2005
				// and VC6 give RaisedSoft. Other styles give Dotted at design time, so the bars
				// stay visible, and None at run time.
				if (borderStyle == UIElementBorderStyle.Default)
				{	
					if (this.WindowStyle == WindowStyle.Office2003)
						borderStyle = UIElementBorderStyle.Solid;
					else if (this.WindowStyle == WindowStyle.VisualStudio2005)
						borderStyle = UIElementBorderStyle.RaisedSoft;
					else if ( this.WindowStyle == WindowStyle.VC6 )
						borderStyle = UIElementBorderStyle.RaisedSoft;
					else
					{
						borderStyle = this.IsDesignMode ? UIElementBorderStyle.Dotted : UIElementBorderStyle.None;
					}
				}

				return Infragistics.Win.DrawUtility.AdjustBorderStyle(borderStyle, this.FlatMode);
			}
		}


		#endregion BorderStyleSplitterBars	
		
		#region ControlPanes

		/// <summary>
		/// Returns an object representing the collection of dockable panes for the UltraDockManager.
		/// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        LocalizedCategory("LC_Collection"),
        LocalizedDescription("LD_UltraDockManager_P_ControlPanes"),]
		public DockableControlPanesCollection ControlPanes
		{
			get
			{
				if (this.controlPanes == null)
				{
					this.controlPanes = new DockableControlPanesCollection();

					// Before the manager is initialized the new collection is not tied to it.
					// Binding is left for later, so it does not run against a half-loaded control.
					if (this.IsInitialized)
						this.controlPanes.InitControl(this);

					this.controlPanes.SubObjectPropChanged += this.subObjectPropChangeHandler;
				}

				return this.controlPanes;
			}
		}

		/// <summary>
		/// Resets the ControlPanes to its default value.
		/// </summary> 
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetControlPanes()
		{
			// Clears only a collection that already exists, and never creates one just to empty
			// it.
			if (this.controlPanes != null)
				this.controlPanes.Clear();			
		}

		/// <summary>
		/// Returns true if the ControlPanes collection has any items.
		/// </summary> 
		protected bool ShouldSerializeControlPanes()
		{
			// A collection that is missing or empty is not persisted.
			return (this.controlPanes != null) && (this.controlPanes.Count > 0);
		}

		#endregion ControlPanes	
		
		#region DefaultPaneSettings

		/// <summary>
		/// Used to get and set the default pane settings for the UltraDockManager
		/// </summary>
		[LocalizedCategory("LC_Appearance"),
		LocalizedDescription("LD_UltraDockManager_P_DefaultPaneSettings"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public PaneSettings DefaultPaneSettings
		{
			get
			{
				// Created lazily and bound to this manager immediately. Its property changes are
				// forwarded through the shared handler.
				if (this.defaultPaneSettings == null)
				{
					this.defaultPaneSettings = new PaneSettings();
				
					this.defaultPaneSettings.InitControl(this);

					this.defaultPaneSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.defaultPaneSettings;
			}
		}

		/// <summary>
		/// returns true if the DefaultPaneSettings have been created;
		/// </summary> 
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HasDefaultPaneSettings
		{
			get { return (null != this.defaultPaneSettings); }
		}

		/// <summary>
		/// returns true if the DefaultPaneSettings should be serialized;
		/// </summary> 
		protected bool ShouldSerializeDefaultPaneSettings()
		{
			// Going through the property first creates the settings if needed, so the field read
			// on the right of the OR is never null here.
			return this.DefaultPaneSettings.ShouldSerialize() || defaultPaneSettings.ForceSerialization;
		}

		/// <summary>
		/// Resets the DefaultPaneSettings property to its default value.
		/// </summary> 
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetDefaultPaneSettings()
		{
			// This avoids creating settings just to reset them.
			if (this.HasDefaultPaneSettings == false)
				return;

			this.defaultPaneSettings.Reset();
		}

		#endregion DefaultPaneSettings

		#region DefaultGroupSettings

		/// <summary>
		/// Used to get and set the default group settings for the UltraDockManager
		/// </summary>
		[LocalizedCategory("LC_Appearance"),
		LocalizedDescription("LD_UltraDockManager_P_DefaultGroupSettings"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public GroupSettings DefaultGroupSettings
		{
			get
			{
				if (this.defaultGroupSettings == null)
				{
					this.defaultGroupSettings = new GroupSettings();
				
					this.defaultGroupSettings.InitControl(this);

					this.defaultGroupSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.defaultGroupSettings;
			}
		}

		/// <summary>
		/// returns true if the DefaultGroupSettings have been created;
		/// </summary> 
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HasDefaultGroupSettings
		{
			get { return (null != this.defaultGroupSettings); }
		}

		/// <summary>
		/// returns true if the DefaultGroupSettings should be serialized;
		/// </summary> 
		protected bool ShouldSerializeDefaultGroupSettings()
		{
			// Going through the property first creates the settings if needed, so the field read
			// on the right of the OR is never null here.
			return this.DefaultGroupSettings.ShouldSerialize() || defaultGroupSettings.ForceSerialization;
		}

		/// <summary>
		/// Resets the DefaultGroupSettings property to its default value.
		/// </summary> 
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetDefaultGroupSettings()
		{
			// This avoids creating settings just to reset them.
			if (this.HasDefaultGroupSettings == false)
				return;

			this.defaultGroupSettings.Reset();
		}

		#endregion DefaultGroupSettings

		#region DragWindowStyle

		/// <summary>
		/// Controls the behavior of how panes appear when they are picked to be docked
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_DragWindowStyle")]
		[DefaultValue(DragWindowStyle.Outline),
		LocalizedCategory("LC_Appearance")]
		public DragWindowStyle DragWindowStyle
		{
			get { return this.dragWindowStyle; }
			set
			{
				if (this.dragWindowStyle != value)
				{				
					// make sure we have a valid value
					if (!Enum.IsDefined(typeof(DragWindowStyle), value))
						throw new InvalidEnumArgumentException("value", (int)value, typeof(DragWindowStyle));

					this.dragWindowStyle = value;

					this.NotifyPropChange(PropertyIds.DragWindowStyle );
				}
			}
		}

		/// <summary>
		/// Returns the resolved DragWindowStyle.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public DragWindowStyle DragWindowStyleResolved
		{
			get
			{
				// Without layered-window support, any chosen style resolves to Outline.
				if ( !UltraDockManager.areLayeredWindowsSupported  )
					return DragWindowStyle.Outline;

				return this.dragWindowStyle;
			}
		}

		#endregion DragWindowStyle

		#region ImageList

		/// <summary>
		/// Specifies the list that holds images for this form
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ImageList")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(null)]
		public ImageList ImageList
		{
			get { return this.imageList; }
			set 
			{
				if (this.imageList != value)
				{
					this.imageList = value;

					this.DirtyChildElements();

					// Only do this if the control is not being initialized
					//
					if (this.IsInitializing == false)
					{
						this.DirtyTabManagers( Utilities.GetTabChangeType( PropertyIds.ImageList ));
					}

					this.NotifyPropChange( PropertyIds.ImageList );
				}
			}
		}
		#endregion ImageList

		#region ImageSizeCaption

		/// <summary>
		/// Gets or sets the size of the image to be displayed in the caption area.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ImageSizeCaption")]
		[LocalizedCategory("LC_Appearance")]
		public System.Drawing.Size ImageSizeCaption
		{
			get 
			{
				return this.imageSizeCaption; 
			}

			set 
			{
				if ( this.imageSizeCaption != value )
				{
					// The size is checked only when it changes. A size smaller than the minimum in
					// either dimension throws, and the stored value stays unchanged.
					if (value.Width < UltraDockManager.MinimumImageSize.Width || 
						value.Height < UltraDockManager.MinimumImageSize.Height)
						throw new ArgumentOutOfRangeException(string.Format(SR.GetString("LE_V2_Exception_42"), UltraDockManager.MinimumImageSize.ToString()));

					this.imageSizeCaption = value;

					this.InvalidateAutoHideControl(true, true);

					this.InvalidatePaneControls(true, false, true);

					this.DirtyChildElements();

					this.NotifyPropChange( PropertyIds.ImageSizeCaption );
				}
			}
		}
		/// <summary>
		/// Returns true if the ImageSizeCaption should be serialized
		/// </summary>
		/// <returns>
		/// True if the ImageSizeCaption should be serialized
		/// </returns>
		protected bool ShouldSerializeImageSizeCaption()
		{
			return this.imageSizeCaption != UltraDockManager.DefaultImageSize;
		}
		/// <summary>
		/// Resets the ImageSizeCaption property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetImageSizeCaption()
		{
			// Reset goes through the setter, so the minimum-size check, the invalidation and the
			// change notification all run.
			this.ImageSizeCaption = UltraDockManager.DefaultImageSize;
		}
		/// <summary>
		/// Returns the resolved ImageSizeCaption.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public System.Drawing.Size ImageSizeCaptionResolved
		{
			get
			{
				// DefaultImageSize acts as an "unset" marker. While the stored size equals it, the
				// caption uses DefaultImageSizeCaption instead. Any other size is used as is.
				return this.imageSizeCaption == UltraDockManager.DefaultImageSize ?
						 UltraDockManager.DefaultImageSizeCaption : this.imageSizeCaption;
			} 		
		}

		#endregion ImageSizeCaption	
	
		#region ImageSizeTab

		/// <summary>
		/// Gets or sets the size of the image to be displayed in the tab.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ImageSizeTab")]
		[LocalizedCategory("LC_Appearance")]
		public System.Drawing.Size ImageSizeTab
		{
			get 
			{
				return this.imageSizeTab; 
			}

			set 
			{
				if ( this.imageSizeTab != value )
				{
					// A width or height below the minimum throws before anything is stored or
					// invalidated.
					if (value.Width < UltraDockManager.MinimumImageSize.Width || 
						value.Height < UltraDockManager.MinimumImageSize.Height)
						throw new ArgumentOutOfRangeException(string.Format(SR.GetString("LE_V2_Exception_43"), UltraDockManager.MinimumImageSize.ToString()));
				
					this.imageSizeTab = value;

					// Tab areas, pane controls and tab managers are refreshed only outside
					// initialization. Child elements are dirtied and the change is raised in both
					// cases.
					if (this.IsInitializing == false)
					{
						this.InvalidateUnpinnedTabAreas(true, true);

						this.InvalidatePaneControls(true, false, true);

						this.DirtyTabManagers( Utilities.GetTabChangeType( PropertyIds.ImageSizeTab ));
					}

                    this.DirtyChildElements();

					this.NotifyPropChange( PropertyIds.ImageSizeTab );
				}
			}
		}

		/// <summary>
		/// Returns true if the ImageSizeTab should be serialized
		/// </summary>
		/// <returns>
		/// True if the ImageSizeTab should be serialized
		/// </returns>
		protected bool ShouldSerializeImageSizeTab()
		{
			return this.imageSizeTab != UltraDockManager.DefaultImageSize;
		}

		/// <summary>
		/// Resets the ImageSizeTab property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetImageSizeTab()
		{
			// Reset goes through the setter, so the minimum-size check, the invalidation and the
			// change notification all run.
			this.ImageSizeTab = UltraDockManager.DefaultImageSize;
		}

		/// <summary>
		/// Returns the resolved ImageSizeTab.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public System.Drawing.Size ImageSizeTabResolved
		{
			get
			{
				// Same marker rule as the caption size, but an unset tab size resolves to
				// DefaultResolvedImageSize.
				return this.imageSizeTab == UltraDockManager.DefaultImageSize ?
						 UltraDockManager.DefaultResolvedImageSize : this.imageSizeTab;
			} 		
		}


		#endregion ImageSizeTab
		
		#region DockAreas

		/// <summary>
		/// Returns an object representing the collection of dock areas for the UltraDockManager.
		/// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        LocalizedCategory("LC_Collection"),
        LocalizedDescription("LD_UltraDockManager_P_DockAreas"),]
		public DockAreasCollection DockAreas
		{
			get
			{
				if (this.dockAreas == null)
				{
					this.dockAreas = new DockAreasCollection();
				
					// Same rule as ControlPanes: the collection is bound to the control only once
					// initialization has finished.
					if (this.IsInitialized)
						this.dockAreas.InitControl(this);

					this.dockAreas.SubObjectPropChanged += this.subObjectPropChangeHandler;
				}

				return this.dockAreas;
			}
		}

		/// <summary>
		/// Returns true if the DockAreas collection has any items.
		/// </summary> 
		protected bool ShouldSerializeDockAreas()
		{
			return (this.dockAreas != null) && (this.dockAreas.Count > 0);
		}

		#endregion DockAreas	
		
		#region ScaleImages
		/// <summary>
		/// Used to indicate whether images should be stretched to best match a given pane.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ScaleImages")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(Infragistics.Win.ScaleImage.Always)]
		public ScaleImage ScaleImages
		{
			get { return this.scaleImages; }
			set
			{
				if (this.scaleImages != value)
				{
					// make sure we have a valid value
					if (!Enum.IsDefined(typeof(ScaleImage), value))
						throw new InvalidEnumArgumentException("value", (int)value, typeof(ScaleImage));

					this.scaleImages = value;

					// Invalidations are skipped during initialization, while dirtying child
					// elements and notifying always happen.
					if (this.IsInitializing == false)
					{
						this.InvalidateUnpinnedTabAreas(true, true);

						this.InvalidatePaneControls(true, false, true);

						this.InvalidateAutoHideControl(true, true);

						this.DirtyTabManagers( Utilities.GetTabChangeType( PropertyIds.ScaleImages ));
					}

					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.ScaleImages );
				}
			}
		}
		#endregion ScaleImages

		#region ShowPinButton

		/// <summary>
		/// Gets or sets whether the pinning button should show by default.
		/// </summary>
		[DefaultValue(true), 
		LocalizedDescription("LD_UltraDockManager_P_ShowPinButton"),
		LocalizedCategory("LC_Appearance")]
		public bool ShowPinButton
		{
			get { return this.showPinButton; }
			set
			{
				if (this.showPinButton != value)
				{
					this.showPinButton = value;

					// Unpinned tab-area visibility can resolve from ShowPinButton, so it is
					// recomputed here.
					this.ResetUnpinnedTabAreaVisibility();
					
					// mark all elements as dirty, otherwise the caption buttons wont update
					//
					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.ShowPinButton);
				}
			}
		}

		#endregion ShowPinButton

		#region ShowCloseButton		

		/// <summary>
		/// Indicates whether panes in this control should show a close button by default.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ShowCloseButton"),
		LocalizedCategory("LC_Appearance"),
		DefaultValue(true)]
		public bool ShowCloseButton
		{
			get	{ return this.showCloseButton; } 
			set
			{
				if (this.showCloseButton != value)
				{
					this.showCloseButton = value;
					
					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.ShowCloseButton);
				}
			}
		}
		#endregion ShowCloseButton

		#region ShowMaximizeButton		

		/// <summary>
		/// Indicates whether panes in this control should show a maximize button by default.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ShowMaximizeButton"),
		LocalizedCategory("LC_Appearance"),
		DefaultValue(false)]
		public bool ShowMaximizeButton
		{
			get	{ return this.showMaximizeButton; } 
			set
			{
				if (this.showMaximizeButton != value)
				{
					this.showMaximizeButton = value;
					
					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.ShowMaximizeButton);
				}
			}
		}
		#endregion ShowMaximizeButton

		#region ShowMenuButton		

		/// <summary>
		/// Indicates whether panes in this control should show a menu button by default.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ShowMenuButton"),
		LocalizedCategory("LC_Appearance"),
		DefaultValue(DefaultableBoolean.Default)]
		public DefaultableBoolean ShowMenuButton
		{
			get	{ return this.showMenuButton; } 
			set
			{
				if (this.showMenuButton != value)
				{
					this.showMenuButton = value;
					
					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.ShowMenuButton);
				}
			}
		}

		/// <summary>
		/// Returns the resolved ShowMenuButton.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool ShowMenuButtonResolved
		{
			get
			{
				
				// Default shows the menu button only for the VisualStudio2005 window style.
				if ( this.ShowMenuButton == DefaultableBoolean.Default )
					return this.WindowStyle == WindowStyle.VisualStudio2005;

				return ( this.ShowMenuButton == DefaultableBoolean.True );
			} 		
		}

		#endregion ShowMenuButton

		#region ShowMinimizeButton		

			/// <summary>
			/// Indicates whether panes in this control should show a minimize button by default.
			/// </summary>
			[LocalizedDescription("LD_UltraDockManager_P_ShowMinimizeButton"),
			LocalizedCategory("LC_Appearance"),
			DefaultValue(false)]
			public bool ShowMinimizeButton
			{
				get	{ return this.showMinimizeButton; } 
				set
				{
					if (this.showMinimizeButton != value)
					{
						this.showMinimizeButton = value;
					
						this.DirtyChildElements();

						this.NotifyPropChange(PropertyIds.ShowMinimizeButton);
					}
				}
			}

		#endregion ShowMinimizeButton

		#region ShowFloatingWindows

		/// <summary>
		/// Gets or sets whether floating windows should be shown.
		/// </summary>
		[DefaultValue(true), 
		LocalizedDescription("LD_UltraDockManager_P_ShowFloatingWindows"),
		LocalizedCategory("LC_Appearance"),
		Browsable(false)]
		public bool ShowFloatingWindows
		{
			get { return this.showFloatingWindows; }
			set
			{
				if (this.showFloatingWindows != value)
				{
					this.showFloatingWindows = value;

					bool visible = this.Visible;

					// The new value, combined with the manager's visibility, is passed explicitly
					// so that floating windows are shown or hidden to match it.
					this.ResetFloatingWindowVisibility(value && visible);

					this.NotifyPropChange(PropertyIds.ShowFloatingWindows);
				}
			}
		}

		#endregion ShowFloatingWindows

		#region ShowToolTips

		/// <summary>
		/// Gets or sets a value indicating whether tooltips are displayed for panes and collapsed tab areas.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_ShowToolTips")]
		[LocalizedCategory("LC_Appearance")]
		[DefaultValue(true)]
		public bool ShowToolTips
		{
			get { return this.showToolTips; }
			set
			{
				if ( this.showToolTips != value )
				{
					this.showToolTips = value;

					this.NotifyPropChange( PropertyIds.ShowToolTips );
				}
			}
		}

		#endregion //ShowToolTips

		#region SplitterBarAppearance

		/// <summary>
		/// An Appearance but whose properties default to those of the current splitter bar element.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_SplitterBarAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Infragistics.Win.AppearanceBase SplitterBarAppearance
		{
			get
			{
				if (this.splitterBarAppearanceHolder == null )
				{
					this.splitterBarAppearanceHolder = new AppearanceHolder();

					this.splitterBarAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				// The holder is rebound to the current Appearances collection on every read, so it
				// follows any change to that collection.
				this.splitterBarAppearanceHolder.Collection = this.Appearances;

				return this.splitterBarAppearanceHolder.Appearance;
			}
			set
			{
				// Assignment runs when no holder or appearance exists yet, even if the value
				// matches, so the holder gets created and bound.
				if (this.splitterBarAppearanceHolder == null || 
					!this.splitterBarAppearanceHolder.HasAppearance ||
					value != this.splitterBarAppearanceHolder.Appearance)
				{
					if ( this.splitterBarAppearanceHolder == null )
					{
						this.splitterBarAppearanceHolder = new AppearanceHolder();

						this.splitterBarAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
					}

					this.splitterBarAppearanceHolder.Collection = this.Appearances;
					
					this.splitterBarAppearanceHolder.Appearance = value;

					this.InvalidateControls();

					this.NotifyPropChange(PropertyIds.SplitterBarAppearance );
				}
			}
		}

		/// <summary>
		/// Returns true if there's an appearance object
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HasSplitterBarAppearance
		{
			get { return this.splitterBarAppearanceHolder != null && this.splitterBarAppearanceHolder.HasAppearance; }
		}

		/// <summary>
		/// Returns true if the SplitterBarAppearance property needs persisting.
		/// </summary>
		protected bool ShouldSerializeSplitterBarAppearance()
		{
			// Only an existing holder that has an appearance is asked whether it needs persisting.
			return (this.HasSplitterBarAppearance && this.splitterBarAppearanceHolder.ShouldSerialize());
		}

		/// <summary>
		/// Resets the SplitterBarAppearance property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetSplitterBarAppearance()
		{
			// Without an appearance there is nothing to reset, so no invalidation or notification
			// happens.
			if (this.HasSplitterBarAppearance)
			{
				this.splitterBarAppearanceHolder.Reset();

				this.InvalidateControls();

				this.NotifyPropChange( PropertyIds.SplitterBarAppearance );
			}
		}

		#endregion SplitterBarAppearance

		#region UnpinnedTabAreaAppearance

		/// <summary>
		/// An Appearance but whose properties default to those of the current Tab Area element.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_UnpinnedTabAreaAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Infragistics.Win.AppearanceBase UnpinnedTabAreaAppearance
		{
			get
			{
				if (this.unpinnedTabAreaAppearanceHolder == null )
				{
					this.unpinnedTabAreaAppearanceHolder = new AppearanceHolder();

					this.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}


				// The holder is rebound to the current Appearances collection on every read, so it
				// follows any change to that collection.
				this.unpinnedTabAreaAppearanceHolder.Collection = this.Appearances;

				return this.unpinnedTabAreaAppearanceHolder.Appearance;
			}
			set
			{
				// Assignment runs when no holder or appearance exists yet, even if the value
				// matches, so the holder gets created and bound.
				if (this.unpinnedTabAreaAppearanceHolder == null || 
					!this.unpinnedTabAreaAppearanceHolder.HasAppearance ||
					value != this.unpinnedTabAreaAppearanceHolder.Appearance)
				{
					if ( this.unpinnedTabAreaAppearanceHolder == null )
					{
						this.unpinnedTabAreaAppearanceHolder = new AppearanceHolder();

						this.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
					}
					this.unpinnedTabAreaAppearanceHolder.Collection = this.Appearances;
					
					this.unpinnedTabAreaAppearanceHolder.Appearance = value;

					// Since we are setting the unpinned tab area appearance, we need to invalidate
					// the unpinned tab areas.
					//
					this.InvalidateUnpinnedTabAreas( true, false );

					this.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance );
				}
			}
		}

		/// <summary>
		/// Returns true if there's an appearance object
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HasUnpinnedTabAreaAppearance
		{
			get { return this.unpinnedTabAreaAppearanceHolder != null && this.unpinnedTabAreaAppearanceHolder.HasAppearance; }
		}

		/// <summary>
		/// Returns true if the TabAreaAppearance property needs persisting.
		/// </summary>
		protected bool ShouldSerializeUnpinnedTabAreaAppearance()
		{
			return this.HasUnpinnedTabAreaAppearance && 
				this.unpinnedTabAreaAppearanceHolder.ShouldSerialize();
		}

		/// <summary>
		/// Resets the TabAreaAppearance property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetUnpinnedTabAreaAppearance()
		{
			if (this.HasUnpinnedTabAreaAppearance)
			{
				this.unpinnedTabAreaAppearanceHolder.Reset();

				// Since we are resetting the unpinned tab area appearance, we need to invalidate
				// the unpinned tab areas.
				//
				this.InvalidateUnpinnedTabAreas( true, false );

				this.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance );
			}
		}
		#endregion UnpinnedTabAreaAppearance

		#region SplitterBarWidth

		/// <summary>
		/// Gets or sets the width of any splitterbars between the panes in this control.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_P_SplitterBarWidth"),
		LocalizedCategory("LC_Appearance"),
		DefaultValue(5)]
		public int SplitterBarWidth
		{
			get { return this.splitterBarWidth; }
			set
			{
				if (this.splitterBarWidth != value)
				{
					// make sure the width doesn't go below 0
					//
					this.splitterBarWidth = Math.Max(0, value);

					this.DirtyChildElements();

					this.NotifyPropChange(PropertyIds.SplitterBarWidth );
				}
			}
		}
		#endregion SplitterBarWidth

		#region UseDefaultContextMenus

		/// <summary>
		/// Gets or sets a value indicating whether default context menus are shown.
		/// </summary>
		[ LocalizedDescription( "LD_UltraDockManager_P_UseDefaultContextMenus" ) ]
		[ LocalizedCategory( "LC_Behavior" ) ]
		[ DefaultValue( true ) ]
		public bool UseDefaultContextMenus
		{
			get
			{
				return this.useDefaultContextMenus;
			}
			set
			{
				if ( this.useDefaultContextMenus != value )
				{
					this.useDefaultContextMenus = value;
					// Context menus are rebuilt right away only on an initialized control.
					if ( this.IsInitialized )
						this.InitializeContextMenus( );

					this.NotifyPropChange( PropertyIds.UseDefaultContextMenus );
				}
			}
		}

		#endregion // UseDefaultContextMenus

		#region ShowUnpinnedTabAreas

		/// <summary>
		/// Gets and sets a value that specifies whether UnpinnedTabAreas are displayed or
		/// not.
		/// </summary>
		/// <remarks>
		/// <para class='body'>
		/// When <b>ShowUnpinnedTabAreas</b> is left at its default, the resolved value relies
		/// on the <see cref='UltraDockManager.ShowPinButton'/> property. If ShowPinButton is true, then unpinned tab areas will be
        /// visible.
		/// </para>
		/// </remarks>
		/// <seealso cref="ShowUnpinnedTabAreasResolved"/>
		[ LocalizedDescription( "LD_UltraDockManager_P_ShowUnpinnedTabAreas" ) ]
		[ LocalizedCategory( "LC_Appearance" ) ]
		[ DefaultValue( DefaultableBoolean.Default ) ]
		public DefaultableBoolean ShowUnpinnedTabAreas
		{
			get
			{
				return this.showUnpinnedTabAreas;
			}
			set
			{
				if ( this.showUnpinnedTabAreas != value )
				{
					if ( !Enum.IsDefined( typeof(DefaultableBoolean), value ) )
						throw new InvalidEnumArgumentException( "value", (int)value, typeof(DefaultableBoolean) );

					this.showUnpinnedTabAreas = value;

                    // Visibility is recomputed from the resolved value, which may depend on
                    // ShowPinButton.
                    this.ResetUnpinnedTabAreaVisibility();

					this.NotifyPropChange( PropertyIds.ShowUnpinnedTabAreas );
				}
			}
		}

		#endregion // ShowUnpinnedTabAreas

		#region ShowUnpinnedTabAreasResolved

		/// <summary>
		/// Returns the resolved value for the <see cref="ShowUnpinnedTabAreas"/> property.
		/// </summary>
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ Browsable( false ) ]
		public DefaultableBoolean ShowUnpinnedTabAreasResolved
		{
			get
			{
				// An explicit True or False wins. Default follows ShowPinButton, so hiding the pin
				// button also hides unpinned tab areas unless they are set explicitly.
				if ( this.ShowUnpinnedTabAreas != DefaultableBoolean.Default )
					return this.ShowUnpinnedTabAreas;

				return this.ShowPinButton ? DefaultableBoolean.True : DefaultableBoolean.False;
			}
		}

		#endregion // ShowUnpinnedTabAreasResolved

		#region EventManager

		/// <summary>
		/// Returns an object that exposes properties that controls which events are fired.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable( false ) ]
		public DockEventManager EventManager
		{
			get
			{
				// Created lazily on first access and kept for the manager's lifetime.
				if ( null == this.eventManager )
					this.eventManager = new DockEventManager( this );

				return this.eventManager;
			}
		}

		#endregion // EventManager

		#endregion Public Instance Properties
	}

}
