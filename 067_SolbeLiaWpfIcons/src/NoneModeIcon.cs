/*
 * Defines WPF icon controls, each a UserControl whose visual content is kept in a XAML resource
 * inside the SolbeLia.Wpf.Icons assembly. Creating any of them runs InitializeComponent, which
 * passes the instance and a relative component URI to Application.LoadComponent. While that markup
 * is applied, WPF calls back into Connect through IComponentConnector with a numeric id and the
 * created element. Connect stores element id 1 in a typed property (LayoutRoot in most classes,
 * PartIconRoot in PartIcon) and answers any other id by setting _contentLoaded. That flag is
 * shared by InitializeComponent and Connect, and once set it turns further loading into a no-op.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Markup;
using System.Windows.Media.Animation;
using System.Runtime.CompilerServices;

namespace SolbeLia.Wpf.Icons
{
    /// <summary>
    /// Icon control backed by nonemodeicon.xaml; most classes below repeat this shape and differ
    /// only in the resource path and in the name and type of the element they keep.
    /// </summary>
    [DesignerGenerated()]
    public class NoneModeIcon : UserControl, IComponentConnector
    {

        /// <summary>
        /// Set before LoadComponent runs, so a second InitializeComponent call on the same instance
        /// returns without loading the markup again; Connect can set it too.
        /// </summary>
        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public NoneModeIcon()
        {
            // Runs in the constructor so the markup is applied as soon as the object exists;
            // LayoutRoot is null until Connect receives id 1 during this call.
            InitializeComponent();
        }

        /// <summary>
        /// Backing field for LayoutRoot; it holds the Grid handed over by Connect and is null until
        /// then.
        /// </summary>
        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            // Synchronized makes the setter lock on this instance, so concurrent assignments on
            // one icon run one at a time; the getter takes no lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        /// <summary>
        /// The flag is set first and the XAML loaded second, so repeated or re-entrant calls return
        /// early; the relative URI names the assembly and the lowercase resource path, and both
        /// must match the built resource or loading fails.
        /// </summary>
        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/nonemodeicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            // Id 1 is the only id whose target this method keeps; the cast throws
            // InvalidCastException if that target is not a Grid.
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                // Any id other than 1 sets the loaded flag instead of storing an element, so a
                // later InitializeComponent on this instance skips loading.
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Same loading scheme as NoneModeIcon, bound to okicon.xaml, with its id-1 Grid kept in
    /// LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class OkIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public OkIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/okicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        /// <summary>
        /// Meant to be called by the XAML loader inside LoadComponent; EditorBrowsable(Never) hides
        /// it from code completion.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DebuggerNonUserCode()]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads parameterlinkicon.xaml the same way but keeps no element field, so nothing from the
    /// markup is reachable through the instance.
    /// </summary>
    [DesignerGenerated()]
    public class ParameterLinkIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public ParameterLinkIcon()
        {
            InitializeComponent();
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/parameterlinkicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        /// <summary>
        /// With no element to store, every call, whatever the id or target, only sets the loaded
        /// flag.
        /// </summary>
        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            this._contentLoaded = true;
        }
    }

    /// <summary>
    /// Loads particon.xaml; unlike the Grid-based icons, the element it keeps for id 1 is typed as
    /// PartIcon.
    /// </summary>
    [DesignerGenerated()]
    public class PartIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public PartIcon()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Holds the element received with id 1; it is null until Connect runs.
        /// </summary>
        private PartIcon _PartIconRoot;

        internal virtual PartIcon PartIconRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _PartIconRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _PartIconRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/particon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                // The cast throws InvalidCastException if the loader passes anything other than a
                // PartIcon for id 1.
                PartIconRoot = (PartIcon)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads printmodeicon.xaml and keeps the Grid received as id 1 in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class PrintModeIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public PrintModeIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        /// <summary>
        /// Example: new PrintModeIcon() sets _contentLoaded to true and then loads
        /// /SolbeLia.Wpf.Icons;component/printmodeicon.xaml; a second InitializeComponent call sees
        /// true and returns at once.
        /// </summary>
        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/printmodeicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [DebuggerNonUserCode()]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads propertiesmodeicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class PropertiesModeIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public PropertiesModeIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        /// <summary>
        /// Internal and virtual, so only code in this assembly can read it, and only a subclass
        /// within this assembly can override it.
        /// </summary>
        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/propertiesmodeicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [DebuggerNonUserCode()]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads redoicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class RedoIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public RedoIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/redoicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            // Only id 1 is stored; the Grid cast throws if the loader passes another element type
            // for it.
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads reloadicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class ReloadIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public ReloadIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/reloadicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            // An id other than 1 leaves LayoutRoot untouched and only marks the control as loaded.
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads runmacroicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class RunMacroIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public RunMacroIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        /// <summary>
        /// Returns early once _contentLoaded is true, whether the constructor or Connect set it.
        /// </summary>
        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/runmacroicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [DebuggerNonUserCode()]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads saveascopyicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class SaveAsCopyIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public SaveAsCopyIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            // The setter locks on this instance, so any other Synchronized instance member on the
            // same object waits for it.
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/saveascopyicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads saveicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class SaveIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public SaveIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/saveicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        /// <summary>
        /// Invoked through IComponentConnector while LoadComponent applies saveicon.xaml, so
        /// LayoutRoot is set before the constructor returns if the markup supplies id 1.
        /// </summary>
        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads tablemodeicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class TableModeIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public TableModeIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        /// <summary>
        /// The resource path is lowercase; it must match the built resource name exactly.
        /// </summary>
        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/tablemodeicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads undoicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class UndoIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public UndoIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/undoicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            // Id 1 goes through the synchronized LayoutRoot setter rather than straight into the
            // field.
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                this._contentLoaded = true;
            }
        }
    }

    /// <summary>
    /// Loads warningicon.xaml and keeps its id-1 Grid in LayoutRoot.
    /// </summary>
    [DesignerGenerated()]
    public class WarningIcon : UserControl, IComponentConnector
    {

        private bool _contentLoaded;

        [DebuggerNonUserCode()]
        public WarningIcon()
        {
            InitializeComponent();
        }

        private Grid _LayoutRoot;

        internal virtual Grid LayoutRoot
        {
            [DebuggerNonUserCode()]
            get
            {
                return _LayoutRoot;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                _LayoutRoot = value;
            }
        }

        /// <summary>
        /// Same guard and load order as the other icons: the flag is set first, then LoadComponent
        /// applies warningicon.xaml to this instance.
        /// </summary>
        [DebuggerNonUserCode()]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocater = new Uri("/SolbeLia.Wpf.Icons;component/warningicon.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocater);
        }

        [DebuggerNonUserCode()]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                LayoutRoot = (Grid)target;
            }
            else
            {
                // Any id other than 1 sets the flag, so a later InitializeComponent call does
                // nothing.
                this._contentLoaded = true;
            }
        }
    }
}
