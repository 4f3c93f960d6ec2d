// Stands in for the Crownwood.Magic docking library: a docking manager that docks tool windows (contents) at an
// edge of a form, each under a caption bar with its title and a close button, and hides and shows them.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Crownwood.Magic.Common
{
    public enum VisualStyle { IDE, Plain }
}

namespace Crownwood.Magic.Menus
{
    /// <summary>A menu command; the program only imports this namespace.</summary>
    public class MenuCommand : MenuItem { }
}

namespace Crownwood.Magic.Controls
{
    /// <summary>A flat button; the program only imports this namespace.</summary>
    public class InertButton : Button { }
}

namespace Crownwood.Magic.Docking
{
    public enum State { Floating, DockTop, DockBottom, DockLeft, DockRight }

    public class Content
    {
        internal Panel Host;
        public Control Control { get; internal set; }
        public string Title { get; set; }
        public ImageList ImageList { get; set; }
        public int ImageIndex { get; set; }
        public Size DisplaySize { get; set; } = new Size(150, 150);
        public bool CaptionBar { get; set; } = true;
        public bool CloseButton { get; set; } = true;
    }

    public class ContentCollection : List<Content>
    {
        public Content Add(Control control, string title, ImageList imageList, int imageIndex)
        {
            var c = new Content { Control = control, Title = title, ImageList = imageList, ImageIndex = imageIndex };
            Add(c);
            return c;
        }
    }

    public class DockingManager
    {
        readonly ContainerControl host;

        public DockingManager(ContainerControl host, Common.VisualStyle style)
        {
            this.host = host;
            Style = style;
        }

        public Common.VisualStyle Style { get; }

        /// <summary>The control that stays outside the docked contents (docked before them).</summary>
        public Control OuterControl { get; set; }

        public ContentCollection Contents { get; } = new ContentCollection();

        public Content AddContentWithState(Content content, State state)
        {
            if (!Contents.Contains(content)) Contents.Add(content);
            var panel = new Panel { Dock = state == State.DockLeft ? DockStyle.Left : state == State.DockTop ? DockStyle.Top : state == State.DockBottom ? DockStyle.Bottom : DockStyle.Right };
            panel.Size = content.DisplaySize;
            var form = content.Control as Form;
            if (form != null) { form.TopLevel = false; form.FormBorderStyle = FormBorderStyle.None; }
            content.Control.Dock = DockStyle.Fill;
            panel.Controls.Add(content.Control);
            if (content.CaptionBar)
            {
                var caption = new Label { Text = content.Title, Dock = DockStyle.Top, Height = 20, TextAlign = ContentAlignment.MiddleLeft, BackColor = SystemColors.ActiveCaption, ForeColor = SystemColors.ActiveCaptionText };
                if (content.CloseButton)
                {
                    var close = new Button { Text = "x", Dock = DockStyle.Right, Width = 20, FlatStyle = FlatStyle.Flat };
                    close.Click += (s, e) => Show(content, false);
                    caption.Controls.Add(close);
                }
                panel.Controls.Add(caption);
            }
            host.Controls.Add(panel);
            // Docking runs from the back of the z-order: after the outer control, before the MDI client that fills the rest.
            if (OuterControl != null && OuterControl.Parent == host) host.Controls.SetChildIndex(panel, host.Controls.GetChildIndex(OuterControl));
            else host.Controls.SetChildIndex(panel, 0);
            foreach (Control c in host.Controls) if (c is MdiClient) c.BringToFront();
            content.Host = panel;
            Show(content, true);
            return content;
        }

        static void Show(Content content, bool visible)
        {
            content.Control.Visible = visible;
            if (content.Host != null) content.Host.Visible = visible;
        }

        public void HideAllContents() { foreach (Content c in Contents) Show(c, false); }
        public void ShowAllContents() { foreach (Content c in Contents) Show(c, true); }
    }
}
