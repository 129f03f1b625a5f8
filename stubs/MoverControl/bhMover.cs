// Stand-in for the MoverControl two-list picker: two list boxes, and buttons that post back to move the selected items.
using System;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace MoverControl
{
    /// <summary>Both lists live in view state; a post of the "&gt;" or "&lt;" button moves the items selected on that side.</summary>
    public class bhMover : WebControl, IPostBackDataHandler
    {
        private readonly ListItemCollection _left = new ListItemCollection();
        private readonly ListItemCollection _right = new ListItemCollection();

        public ListItemCollection LeftItems
        {
            get { return _left; }
        }

        public ListItemCollection RightItems
        {
            get { return _right; }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Page.RegisterRequiresPostBack(this);
        }

        protected override void RenderContents(HtmlTextWriter w)
        {
            RenderList(w, "left", _left);
            w.Write("<input type=\"submit\" name=\"" + UniqueID + "$move\" value=\"&gt;\" /> ");
            w.Write("<input type=\"submit\" name=\"" + UniqueID + "$move\" value=\"&lt;\" /> ");
            RenderList(w, "right", _right);
        }

        private void RenderList(HtmlTextWriter w, string side, ListItemCollection items)
        {
            w.Write("<select multiple=\"multiple\" size=\"12\" style=\"min-width:200px\" name=\"" + UniqueID + "$" + side + "\">");
            for (int i = 0; i < items.Count; i++)
                w.Write("<option value=\"" + i + "\">" + HttpUtility.HtmlEncode(items[i].Text) + "</option>");
            w.Write("</select> ");
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string move = postCollection[UniqueID + "$move"];
            if (move == ">")
                Move(postCollection.GetValues(UniqueID + "$left"), _left, _right);
            else if (move == "<")
                Move(postCollection.GetValues(UniqueID + "$right"), _right, _left);
            return false;
        }

        private static void Move(string[] selected, ListItemCollection from, ListItemCollection to)
        {
            if (selected == null)
                return;
            ListItem[] items = new ListItem[selected.Length];
            for (int i = 0; i < selected.Length; i++)
                items[i] = from[int.Parse(selected[i])];
            foreach (ListItem item in items)
            {
                from.Remove(item);
                to.Add(item);
            }
        }

        public void RaisePostDataChangedEvent() { }

        protected override object SaveViewState()
        {
            return new object[] { base.SaveViewState(), Pack(_left), Pack(_right) };
        }

        protected override void LoadViewState(object savedState)
        {
            object[] state = (object[])savedState;
            base.LoadViewState(state[0]);
            Unpack((string[])state[1], _left);
            Unpack((string[])state[2], _right);
        }

        private static string[] Pack(ListItemCollection items)
        {
            string[] packed = new string[items.Count * 2];
            for (int i = 0; i < items.Count; i++)
            {
                packed[2 * i] = items[i].Text;
                packed[2 * i + 1] = items[i].Value;
            }
            return packed;
        }

        private static void Unpack(string[] packed, ListItemCollection items)
        {
            items.Clear();
            for (int i = 0; i < packed.Length; i += 2)
                items.Add(new ListItem(packed[i], packed[i + 1]));
        }
    }
}
