// Stand-in for the VSTO runtime (Microsoft.Office.Tools and Microsoft.Office.Tools.Ribbon):
// the add-in base class, the factories and the ribbon controls, with only the members the add-ins
// use. The host program (stubs/OfficeHost) drives them the way Office and VSTO would.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Microsoft.Office.Tools.Ribbon;

namespace Microsoft.Office.Tools
{
    public interface Factory
    {
        RibbonFactory GetRibbonFactory();
    }

    /// <summary>What the host calls on an add-in; VSTO keeps these steps protected.</summary>
    public interface IAddInEntryPoint
    {
        void Initialize();
        void OnStartup();
        void OnShutdown();
        OfficeRibbonBase[] CreateRibbons();
        object RequestComAddInAutomationService();
    }

    public class AddInBase : Component, IAddInEntryPoint
    {
        readonly IServiceProvider serviceProvider;
        public event EventHandler Startup;
        public event EventHandler Shutdown;

        public AddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
        {
            this.serviceProvider = serviceProvider;
        }

        /// <summary>Asks the host for one of its objects, e.g. the Application.</summary>
        protected T GetHostItem<T>(Type type, string cookie) => (T)serviceProvider.GetService(type);

        protected virtual void Initialize() { }
        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        /// <summary>By default every ribbon class of the add-in's assembly with a parameterless constructor.</summary>
        protected virtual OfficeRibbonBase[] CreateRibbonObjects() =>
            GetType().Assembly.GetTypes()
                .Where(t => typeof(OfficeRibbonBase).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null)
                .Select(t => (OfficeRibbonBase)Activator.CreateInstance(t)).ToArray();

        protected virtual object RequestComAddInAutomationService() => null;

        void IAddInEntryPoint.Initialize() => Initialize();
        void IAddInEntryPoint.OnStartup() => OnStartup();
        void IAddInEntryPoint.OnShutdown() => OnShutdown();
        OfficeRibbonBase[] IAddInEntryPoint.CreateRibbons() => CreateRibbonObjects();
        object IAddInEntryPoint.RequestComAddInAutomationService() => RequestComAddInAutomationService();
    }

    /// <summary>The factory the host hands to an add-in; one class serves every application.</summary>
    public class HostFactory : Excel.ApplicationFactory, Word.ApplicationFactory, PowerPoint.ApplicationFactory
    {
        public RibbonFactory GetRibbonFactory() => new DefaultRibbonFactory();
    }
}

namespace Microsoft.Office.Tools.Excel { public interface ApplicationFactory : Factory { } }
namespace Microsoft.Office.Tools.Word { public interface ApplicationFactory : Factory { } }
namespace Microsoft.Office.Tools.PowerPoint { public interface ApplicationFactory : Factory { } }

namespace Microsoft.Office.Tools.Ribbon
{
    public enum RibbonControlIdType { Custom, Office, Mso = Office }

    public class RibbonControlId
    {
        public RibbonControlIdType ControlIdType { get; set; }
        public string OfficeId { get; set; }
    }

    public class RibbonUIEventArgs : EventArgs { }

    public class RibbonControlEventArgs : EventArgs
    {
        public RibbonControl Control { get; }
        public RibbonControlEventArgs(RibbonControl control) { Control = control; }
    }

    public interface RibbonFactory
    {
        RibbonTab CreateRibbonTab();
        RibbonGroup CreateRibbonGroup();
        RibbonButton CreateRibbonButton();
        RibbonMenu CreateRibbonMenu();
        RibbonSeparator CreateRibbonSeparator();
    }

    public class DefaultRibbonFactory : RibbonFactory
    {
        public RibbonTab CreateRibbonTab() => new RibbonTab();
        public RibbonGroup CreateRibbonGroup() => new RibbonGroup();
        public RibbonButton CreateRibbonButton() => new RibbonButton();
        public RibbonMenu CreateRibbonMenu() => new RibbonMenu();
        public RibbonSeparator CreateRibbonSeparator() => new RibbonSeparator();
    }

    public class RibbonComponent : Component
    {
        public string Name { get; set; }
        public object Tag { get; set; }
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void PerformLayout() { }
    }

    public class RibbonControl : RibbonComponent
    {
        public string Label { get; set; }
        public string ScreenTip { get; set; }
        public string SuperTip { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool ShowImage { get; set; }
        public bool ShowLabel { get; set; } = true;
        public Image Image { get; set; }
        public string OfficeImageId { get; set; }
        public Microsoft.Office.Core.RibbonControlSize ControlSize { get; set; }
        public RibbonControlId ControlId { get; } = new RibbonControlId();
        public event EventHandler<RibbonControlEventArgs> Click;

        /// <summary>What Office does when the user clicks the control.</summary>
        public void PerformClick() => Click?.Invoke(this, new RibbonControlEventArgs(this));
    }

    public class RibbonButton : RibbonControl { }
    public class RibbonSeparator : RibbonControl { }
    public class RibbonMenu : RibbonControl { public IList<RibbonControl> Items { get; } = new List<RibbonControl>(); }
    public class RibbonGroup : RibbonControl { public IList<RibbonControl> Items { get; } = new List<RibbonControl>(); }
    public class RibbonTab : RibbonControl { public IList<RibbonGroup> Groups { get; } = new List<RibbonGroup>(); }

    /// <summary>What both ribbon styles share: tabs, Load and Close.</summary>
    public class OfficeRibbonBase : Component
    {
        public string Name { get; set; }
        public string RibbonType { get; set; }
        public IList<RibbonTab> Tabs { get; } = new List<RibbonTab>();
        public event EventHandler<RibbonUIEventArgs> Load;
        public event EventHandler Close;
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void PerformLayout() { }

        /// <summary>Raised by the host when the ribbon is shown.</summary>
        public void RaiseLoad() => Load?.Invoke(this, new RibbonUIEventArgs());
        /// <summary>Raised by the host when the application closes.</summary>
        public void RaiseClose() => Close?.Invoke(this, EventArgs.Empty);

        /// <summary>Every control of the ribbon, menus opened, in display order.</summary>
        public IEnumerable<RibbonControl> AllControls()
        {
            IEnumerable<RibbonControl> walk(RibbonControl c) =>
                new[] { c }.Concat((c as RibbonGroup)?.Items.SelectMany(walk) ?? (c as RibbonMenu)?.Items.SelectMany(walk) ?? Enumerable.Empty<RibbonControl>());
            return Tabs.SelectMany(t => t.Groups).SelectMany(walk);
        }
    }

    /// <summary>The VSTO 4 ribbon: its controls come from the factory.</summary>
    public class RibbonBase : OfficeRibbonBase
    {
        public RibbonFactory Factory { get; }
        public RibbonBase(RibbonFactory factory) { Factory = factory; }
    }

    /// <summary>The VSTO 3 ribbon: its controls are created with New.</summary>
    public class OfficeRibbon : OfficeRibbonBase { }

    public class RibbonCollectionBase
    {
        readonly List<OfficeRibbonBase> ribbons = new List<OfficeRibbonBase>();
        public RibbonCollectionBase(RibbonFactory factory) { }
        protected RibbonCollectionBase() { }
        public void Add(OfficeRibbonBase ribbon) => ribbons.Add(ribbon);
        protected T GetRibbon<T>() where T : OfficeRibbonBase => ribbons.OfType<T>().FirstOrDefault();
    }

    public class RibbonReadOnlyCollection : RibbonCollectionBase
    {
        public RibbonReadOnlyCollection() { }
    }
}

namespace Microsoft.Office.Core
{
    public enum RibbonControlSize { RibbonControlSizeRegular = 0, RibbonControlSizeLarge = 1 }
}
