using System;
using System.ComponentModel;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {
	/// <summary>
	/// Defines the details of a control in a <see cref="RibbonControlPathList" />.
	/// </summary>
	public class RibbonControlPathItem : DependencyObject {
		// Dependency Properties
		/// <summary>
		/// Identifies the <see cref="Id" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(string), typeof(RibbonControlPathItem), new FrameworkPropertyMetadata(null));

		/// <summary>
		/// Identifies the <see cref="Instance" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty InstanceProperty = DependencyProperty.Register("Instance", typeof(DependencyObject), typeof(RibbonControlPathItem), new FrameworkPropertyMetadata(null));

		/// <summary>
		/// Identifies the <see cref="Label" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty LabelProperty = DependencyProperty.Register("Label", typeof(string), typeof(RibbonControlPathItem), new FrameworkPropertyMetadata(null));

		/// <summary>
		/// Identifies the <see cref="Type" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty TypeProperty = DependencyProperty.Register("Type", typeof(Type), typeof(RibbonControlPathItem), new FrameworkPropertyMetadata(null));


		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonControlPathItem" /> class.
		/// </summary>
		public RibbonControlPathItem() {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonControlPathItem" /> class using the provided values.
		/// </summary>
		/// <param name="obj">A <see cref="DependencyObject" />.</param>
		public RibbonControlPathItem(DependencyObject obj)
			: this() {
			this.Type = obj.GetType();
			this.Id = RibbonControlService.GetId(obj);
			this.Label = RibbonControlService.GetLabel(obj);
		}


		#region Public Properties

		/// <summary>
		/// Gets or sets the identifier of the control.
		/// </summary>
		/// <value>The identifier of the control.</value>
		[DefaultValue((string)null)]
		public string Id {
			get { return (string)this.GetValue(IdProperty); }
			set { this.SetValue(IdProperty, value); }
		}

		/// <summary>
		/// Gets or sets the instance.
		/// </summary>
		/// <value>The instance.</value>
		[DefaultValue((string)null)]
		public DependencyObject Instance {
			get { return (DependencyObject)this.GetValue(InstanceProperty); }
			set { this.SetValue(InstanceProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the label of the control.
		/// </summary>
		/// <value>The label of the control.</value>
		[DefaultValue((string)null)]
		public string Label {
			get { return (string)this.GetValue(LabelProperty); }
			set { this.SetValue(LabelProperty, value); }
		}

		/// <summary>
		/// Gets or sets the run-time type of the control.
		/// </summary>
		/// <value>The run-time type of the control.</value>
		[DefaultValue((string)null)]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods")]
		public Type Type {
			get { return (Type)this.GetValue(TypeProperty); }
			set { this.SetValue(TypeProperty, value); }
		}
		#endregion
	}
}
