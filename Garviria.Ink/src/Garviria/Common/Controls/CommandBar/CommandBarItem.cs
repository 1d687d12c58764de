namespace Garviria.Common.Controls.CommandBar
{
	using System.Drawing;
	using System.ComponentModel;

	/// <summary>
	/// <see cref="CommandBarItem"/> is the base class for <see cref="CommandBarButton"/> 
	/// and <see cref="CommandBarCheckBox"/>.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBarItem : System.ComponentModel.Component 
	{
		/// <summary>
		/// Backing delegate for PropertyChanged; OnPropertyChanged invokes it directly, so derived
		/// classes raise the event through that method.
		/// </summary>
		private PropertyChangedEventHandler propertyChanged;
		public event PropertyChangedEventHandler PropertyChanged
		{
			add
			{
				propertyChanged += value;
			}
			remove
			{
				propertyChanged -= value;
			}
		}

		private bool isEnabled = true;
		private bool isVisible = true;
		private Image image;
		private string text;
		private object tag;

		/// <summary>
		/// Initializes a new instance of the <b>CommandBarItem</b> class.
		/// </summary>
		private CommandBarItem()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <b>CommandBarItem</b> class with the specified text.
		/// </summary>
		/// <param name="text">The text displayed on the <b>CommandBarItem</b>.</param>
		public CommandBarItem(string text)
		{
			this.text = text;
		}

		/// <summary>
		/// Initializes a new instance of the <b>CommandBarItem</b> class with the specified image.
		/// </summary>
		/// <param name="image">The image displayed on the <b>CommandBarItem</b>.</param>
		public CommandBarItem(Image image)
		{
			this.image = image;
		}

		/// <summary>
		/// Initializes a new instance of the <b>CommandBarItem</b> class with the specified image and text.
		/// </summary>
		/// <param name="image">The image displayed on the <b>CommandBarItem</b>.</param>
		/// <param name="text">The text displayed on the <b>CommandBarItem</b>.</param>
		public CommandBarItem(Image image, string text)
		{
			this.text = text;
			this.image = image;
		}

		/// <summary>
		/// Drops the image and text references only when disposing; the image itself is not
		/// disposed here, so whoever supplied it still owns it.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				image = null;
				text = null;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Gets or sets the user data associated with this <b>CommandBarItem</b>.
		/// </summary>
		public virtual object Tag
		{
			get
			{
				return tag;
			}
			set
			{
				tag = value;
			}
		}		

		/// <summary>
		/// Gets or sets a value indicating whether the <b>CommandBarItem</b> is currently visible.
		/// </summary>
		public virtual bool IsVisible
		{
			get
			{
				return isVisible;
			}
			set
			{
				// Setters raise PropertyChanged only on an actual change, so assigning the current
				// value notifies nobody.
				if (value != isVisible)
				{
					isVisible = value;
					OnPropertyChanged(new PropertyChangedEventArgs("IsVisible"));
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the <b>CommandBarItem</b> is currently enabled.
		/// </summary>
		public virtual bool IsEnabled
		{
			get
			{
				return isEnabled;
			}
			set
			{
				if (isEnabled != value)
				{
					isEnabled = value;
					OnPropertyChanged(new PropertyChangedEventArgs("IsEnabled"));
				}
			}
		}


		/// <summary>
		/// Gets or sets the <see cref="System.Drawing.Image"/> image for this button.
		/// </summary>
		public Image Image
		{
			get
			{
				return image;
			}
			set
			{
				// Reference comparison: assigning a different Image object with identical pixels
				// still notifies, while redrawing the same object needs RefreshImage.
				if (value != image)
				{
					image = value;
					OnPropertyChanged(new PropertyChangedEventArgs("Image"));
				}
			}
		}

		/// <summary>
		/// Changing the Image property is a simple way to tell 
		/// your state has changed.  If however the state of the
		/// image never changes, but the way it is to be shown
		/// has (ie, a gray scale version), just call this method.
		/// </summary>
		public void RefreshImage()
		{
			OnPropertyChanged(new PropertyChangedEventArgs("Image"));
		}

		/// <summary>
		/// Gets or sets the text associated with this button.
		/// </summary>
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				// String inequality compares content, so assigning an equal string does not
				// notify; null to non-null does.
				if (value != text)
				{
					text = value;
					OnPropertyChanged(new PropertyChangedEventArgs("Text"));
				}
			}
		}

		/// <summary>
		/// Copy-free check then invoke: listeners see the new value because every setter assigns
		/// the field before calling this.
		/// </summary>
		protected virtual void OnPropertyChanged(PropertyChangedEventArgs e)
		{
			if (propertyChanged != null) 
				propertyChanged(this, e);
		}

	}
}
