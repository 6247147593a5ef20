/*
 * Extends ListView so that after the native control paints, every item is painted again by this
 * class: background, icon, sub-item text and a rounded, semi-transparent gradient frame. WndProc
 * starts this redraw on paint messages and DrawListViewItem lays each item out according to the
 * current View. DrawHighLightRect frames the selected items and the item under the mouse. The
 * mouse handlers keep that hovered item in highLighItem and invalidate only the item bounds whose
 * frame changes. The size handlers stretch the tile width to the control width.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;

namespace FileSend.MyControls
{
    /// <summary>
    /// Needs a non-null Parent whenever items are drawn, because both highlight paths read
    /// Parent.BackColor.
    /// </summary>
    public class MyListView : ListView
    {
        /// <summary> 必需的设计器变量。</summary>
        private System.ComponentModel.IContainer components = null;

        //高亮玻璃边框自定义项。
        public ListViewItem highLighItem;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                // Only the designer container is released here; brushes, pens and Graphics objects
                // made while drawing are disposed where they are created.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        #endregion

        public MyListView()
        {
            // Creates the designer container before any other setup, so Dispose always has it to
            // release.
            this.InitializeComponent();

            //双重缓存打开
            this.DoubleBuffered = true;
        }

        //父控件改变时重新计算图块宽度。
        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            // Runs the tile-width calculation again right away, so a control moved to a new parent
            // gets the right tiles before any resize happens. SizeChanged handlers get a null
            // argument from this call.
            this.OnSizeChanged(null);
        }

        //当父窗体颜色改变时需要刷新绘图，不然绘图上面的背景色会有残留。
        protected override void OnParentBackColorChanged(EventArgs e)
        {
            base.OnParentBackColorChanged(e);
            this.Invalidate();
        }

        /// <summary>
        /// Keeps the tile height and makes each tile as wide as the control, less a space kept for
        /// the vertical scroll bar.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            //宽度不大于0时不修改图块尺寸。
            int scrollBarWidth = 0;

            //根据系统版本预留滚动条的宽度。
            if ((Environment.OSVersion.Version) >= (new Version(6, 0, 0, 0)))
            {
                // Example: a control 300 pixels wide on OS version 6.0 or later gets tiles 283
                // pixels wide. On earlier versions the same control gets 270.
                scrollBarWidth = 17;
            }
            else
            {
                scrollBarWidth = 30;
            }

            Size newSize = TileSize;
            newSize.Width = this.Width - scrollBarWidth;
            // If the width is zero or less, or the tile height is zero, TileSize keeps its old
            // value.
            if (newSize.Width > 0 && newSize.Height > 0)
            {
                TileSize = newSize;
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // The repaint runs later, after highLighItem is null, so no hover frame is drawn on
            // it.
            this.Invalidate();
            this.highLighItem = null;
        }

        /// <summary>
        /// Compares the item under the cursor with the last hovered item and marks only the changed
        /// areas for repaint. A selected item is not invalidated on hover, because its selected
        /// frame is drawn anyway and hovering would not change it.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            ListViewItem thisLvi = this.GetItemAt(e.X, e.Y);
            if (thisLvi == null)
            {
                // The cursor is now over empty space, so only the old hover frame needs to be
                // erased.
                if (this.highLighItem != null)
                {
                    this.Invalidate(this.highLighItem.Bounds);
                }
                this.highLighItem = null;
                return;
            }

            if (this.highLighItem != null)
            {
                // Moving within the same item changes nothing, so nothing is repainted.
                if (this.highLighItem != thisLvi)
                {
                    this.Invalidate(this.highLighItem.Bounds);
                    if (!thisLvi.Selected)
                    {
                        this.Invalidate(thisLvi.Bounds);
                    }
                }
            }
            else
            {
                if (!thisLvi.Selected)
                {
                    this.Invalidate(thisLvi.Bounds);
                }
            }
            this.highLighItem = thisLvi;
        }

        #region 绘制圆角

        /// <summary>
        /// 高亮绘制圆角矩形框。
        /// </summary>
        private void DrawHighLightRect(ListViewItem item)
        {
            // Draws on a new Graphics for the control rather than the one used by the paint pass.
            // It uses the parent's back color with the white-topped gradient, which is the hover
            // look.
            using (Graphics g = this.CreateGraphics())
            {
                this.DrawHighLightRect(item, g, this.Parent.BackColor, false);
            }
        }

        /// <summary>
        /// 高亮绘制圆角矩形框。
        /// </summary>
        /// <param name="IsAllColor">是否整个图标颜色为hightLightColor</param>
        private void DrawHighLightRect(ListViewItem item, Graphics g, Color hightLightColor, bool IsAllColor)
        {
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias; //消除锯齿

            // The bottom of the fill is more opaque (alpha 80) than the top (alpha 30), so the
            // item's icon and text stay visible under the fill. When IsAllColor is false the top
            // fades toward white instead of the highlight color.
            Color bottomColor = Color.FromArgb(80, hightLightColor);
            Color topColor;
            if (IsAllColor)
            {//实际的高亮笔刷，从上到下有颜色变化。
                topColor = Color.FromArgb(30, hightLightColor);
            }
            else
            {
                topColor = Color.FromArgb(30, Color.White);
            }
            System.Drawing.Drawing2D.LinearGradientBrush brush = new System.Drawing.Drawing2D.LinearGradientBrush
                        (item.Bounds, topColor, bottomColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical);

            Region region;
            const int curveRadius = 4;
            {
                // The region has the same corner size as the arcs drawn below, so the fill and the
                // border line up.
                region = SharedFunction.CreateRoundRectRgn(item.Bounds.Left, item.Bounds.Top,
                                                            item.Bounds.Right, item.Bounds.Bottom, curveRadius, curveRadius);
            }
            
            g.FillRegion(brush, region);

            Pen pen = new Pen(hightLightColor);
            // Each straight edge stops about curveRadius short of the corners; the four arcs close
            // those gaps. Right and bottom edges use Right-1 and Bottom-1 so the border stays
            // inside the bounds.
            g.DrawLine(pen, item.Bounds.Left + curveRadius - 1, item.Bounds.Top, item.Bounds.Right - curveRadius, item.Bounds.Top);
            g.DrawLine(pen, item.Bounds.Left + curveRadius - 1, item.Bounds.Bottom - 1, item.Bounds.Right - curveRadius, item.Bounds.Bottom - 1);
            g.DrawLine(pen, item.Bounds.Left, item.Bounds.Top + curveRadius - 1, item.Bounds.Left, item.Bounds.Bottom - curveRadius);
            g.DrawLine(pen, item.Bounds.Right - 1, item.Bounds.Top + curveRadius - 1, item.Bounds.Right - 1, item.Bounds.Bottom - curveRadius);
            // Each arc sits in a 4x4 box in its corner. The start angles -180, -90, 0 and 90 pick
            // top-left, top-right, bottom-right and bottom-left, and each arc sweeps 90 degrees.
            g.DrawArc(pen, new Rectangle(item.Bounds.Left, item.Bounds.Top, curveRadius, curveRadius), -180f, 90f);
            g.DrawArc(pen, new Rectangle(item.Bounds.Right - curveRadius - 1, item.Bounds.Top, curveRadius, curveRadius), -90f, 90f);
            g.DrawArc(pen, new Rectangle(item.Bounds.Right - curveRadius - 1, item.Bounds.Bottom - curveRadius - 1, curveRadius, curveRadius), 0f, 90f);
            g.DrawArc(pen, new Rectangle(item.Bounds.Left, item.Bounds.Bottom - curveRadius - 1, curveRadius, curveRadius), 90f, 90f);

            brush.Dispose();
            pen.Dispose();
            region.Dispose();
        }
        #endregion

        /// <summary>
        /// The base procedure runs first so the native painting is finished. The custom drawing
        /// then goes over it instead of being painted over.
        /// </summary>
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            base.WndProc(ref m);

            switch (m.Msg)
            {
                case 0x0F:    //WM_PAINT
                case 0x0133:  //WM_CTLCOLOREDIT      
                    using (Graphics g = this.CreateGraphics())
                    {

                        //当调用自定义绘图时，不能自动绘制边框。
                        if (this.BorderStyle == BorderStyle.FixedSingle)
                        {
                            // Paints over the one-pixel left and right edge columns, from y=1 to
                            // Height-2, with the control's own back color.
                            Pen pen = new Pen(this.BackColor, 1);
                            g.DrawLine(pen, 0, 1, 0, this.Height - 2);
                            g.DrawLine(pen, this.Width - 1, 1, this.Width - 1, this.Height - 2);

                            pen.Dispose();
                        }

                        //根据边框样式确定绘图偏移量
                        int borderOffset = 0;
                        switch (this.BorderStyle)
                        {
                            case BorderStyle.Fixed3D:
                                // Example: with Fixed3D, an item whose bounds begin at (0,0) is
                                // drawn at pixel (2,2) of the window, inside the border.
                                borderOffset = 2;
                                break;
                            case BorderStyle.FixedSingle:
                                borderOffset = 1;
                                break;
                            case BorderStyle.None:
                                borderOffset = 0;
                                break;
                        }

                        //按边框宽度偏移，高亮矩形框才能
                        //和项的边界重合。
                        g.TranslateTransform(borderOffset, borderOffset);
                        // Every item in Items is redrawn, not only the visible ones. The clip
                        // keeps each item's drawing inside its own bounds.
                        foreach (ListViewItem lvi in this.Items)
                        {
                            g.SetClip(lvi.Bounds);
                            this.DrawListViewItem(lvi, g);
                        }
                    }
                    break;
            }//switch
        }

        #region 绘制文件listview

        /// <summary>
        /// 重新绘图图标
        /// </summary>
        private void DrawListViewItem(ListViewItem newLvi, Graphics g)
        {
            // Stays 0 when the matching image list is missing, so the layout then leaves no room
            // for an icon.
            int smallIconWidth = 0;
            int largeIconWidth = 0;
            int largeIconHeight = 0;
            if (this.SmallImageList != null)
            {
                smallIconWidth = this.SmallImageList.ImageSize.Width;
            }
            if (this.LargeImageList != null)
            {
                largeIconWidth = this.LargeImageList.ImageSize.Width;
                largeIconHeight = this.LargeImageList.ImageSize.Height;
            }

            //用背景色绘画矩形，用于覆盖原来的绘图
            SolidBrush brush = new SolidBrush(this.BackColor);
            // Covers the native drawing so the native text and selection do not show through.
            g.FillRectangle(brush, newLvi.Bounds);
            brush.Dispose();

            //绘制图标
            int leftMargin = 0;
            int topMargin = 0;
            // Example: a Tile item 56 pixels high with a 48-pixel icon gets topMargin 4, so the
            // icon is centered vertically. A LargeIcon item 80 pixels wide with a 32-pixel icon
            // gets leftMargin 24, so it is centered horizontally.
            switch (this.View)
            {
                case System.Windows.Forms.View.Tile:
                    leftMargin = 2;
                    topMargin = (newLvi.Bounds.Height - largeIconHeight) / 2;
                    break;
                case System.Windows.Forms.View.LargeIcon:
                    leftMargin = (newLvi.Bounds.Width - largeIconWidth) / 2;
                    topMargin = 2;
                    break;
                case System.Windows.Forms.View.SmallIcon:
                    leftMargin = 0;
                    topMargin = 0;
                    break;
                case System.Windows.Forms.View.List:
                    leftMargin = 0;
                    topMargin = 0;
                    break;
                case System.Windows.Forms.View.Details:
                    leftMargin = 4;
                    topMargin = 0;
                    break;
            }//switch
            if (newLvi.ImageList != null)
            {
                // An image index of 0 or more is used first. The image key is used only when there
                // is no index and the key exists in the list; otherwise no icon is drawn.
                if (newLvi.ImageIndex >= 0)
                {
                    Image img = newLvi.ImageList.Images[newLvi.ImageIndex];
                    g.DrawImage(img, newLvi.Bounds.Left + leftMargin, newLvi.Bounds.Top + topMargin);
                }
                else if (newLvi.ImageKey != string.Empty && newLvi.ImageList.Images.ContainsKey(newLvi.ImageKey))
                {
                    Image img = newLvi.ImageList.Images[newLvi.ImageKey];
                    g.DrawImage(img, newLvi.Bounds.Left + leftMargin, newLvi.Bounds.Top + topMargin);
                }
            }

            //绘制文本
            List<RectangleF> drawRect = new List<RectangleF>(newLvi.SubItems.Count);

            //tile中各子项高度
            List<float> tileItemHeight = new List<float>(newLvi.SubItems.Count);
            switch (this.View)
            {
                case System.Windows.Forms.View.Tile:
                    // The text starts after the icon, with the margin on both sides of it.
                    // Example: a 48-pixel icon gives 2*2+48 = 52.
                    int tileLeftMargin = 2 * leftMargin + largeIconWidth;
                    float tileAllItemHeight = 0;
                    for (int i = 0; i <= newLvi.SubItems.Count - 1; i++)
                    {
                        SizeF tempSize = g.MeasureString(newLvi.SubItems[i].Text,
                                                            newLvi.Font);
                        // Each line gets one extra pixel of spacing, and the total is compared
                        // with the item height below.
                        tileItemHeight.Add(tempSize.Height + 1);
                        tileAllItemHeight += tempSize.Height + 1;
                    }

                    if (tileAllItemHeight <= newLvi.Bounds.Height)
                    {
                        float yySub = 0; //子项上边框的y坐标偏移量
                        // Example: item height 60 and three sub-items each measuring 15 give 16
                        // each, 48 in all. yySub is then 6 and the rows start 6, 22 and 38 pixels
                        // below the item top.
                        yySub = (newLvi.Bounds.Height - tileAllItemHeight) / 2;

                        float yy = yySub + 0; //每个子项的相对父项的顶部y坐标
                        for (int i = 0; i <= newLvi.SubItems.Count - 1; i++)
                        {
                            RectangleF rect = new RectangleF
                                (newLvi.Bounds.Left + tileLeftMargin,
                                 newLvi.Bounds.Top + yy,
                                 newLvi.Bounds.Width - tileLeftMargin,
                                 tileItemHeight[i]);
                            drawRect.Add(rect);
                            yy += tileItemHeight[i];
                        }
                    }
                    else
                    {//子项总高度超出项的高度时，第一个子项占一半高度，其余子项平分剩余高度

                        float yy = 1;

                        // Bounds.Height is an int, so this is integer division. Example: height 40
                        // gives a first row of 19.
                        tileItemHeight[0] = (newLvi.Bounds.Height - 2) / 2;
                        drawRect.Add(
                                    new RectangleF(
                                    (newLvi.Bounds.Left + tileLeftMargin),
                                    newLvi.Bounds.Top + yy,
                                    (newLvi.Bounds.Width - tileLeftMargin),
                                    tileItemHeight[0])
                                    );

                        // Example: height 40 and four sub-items leave (40-19-2)/3 = 6.33 for each
                        // later row. Row i starts at Top+19+6.33*(i-1).
                        float tileItemHeightInedx = (newLvi.Bounds.Height - tileItemHeight[0] - 2) / (newLvi.SubItems.Count - 1);
                        for (int i = 1; i <= newLvi.SubItems.Count - 1; i++)
                        {
                            tileItemHeight[i] = tileItemHeightInedx;
                            RectangleF rect =
                                new RectangleF
                                    (
            (newLvi.Bounds.Left + tileLeftMargin),
            newLvi.Bounds.Top + tileItemHeight[0] + tileItemHeightInedx * (i - 1),
            (newLvi.Bounds.Width - tileLeftMargin),
            tileItemHeight[i]
                                    );
                            drawRect.Add(rect);
                        }
                    }
                    break;
                    
                case System.Windows.Forms.View.LargeIcon:
                    // The text area fills the rest of the item below the icon, inset one pixel on
                    // each side.
                    RectangleF rect2 = new RectangleF
                        (
        (newLvi.Bounds.Left + 1),
        (newLvi.Bounds.Top + topMargin + largeIconHeight),
        (newLvi.Bounds.Width - 2),                                  
        (newLvi.Bounds.Height - topMargin - largeIconHeight)
                        );
                    drawRect.Add(rect2);
                    break;
                case System.Windows.Forms.View.SmallIcon:
                case System.Windows.Forms.View.List:
                    // Text starts right after the small icon and uses the full item width. Only
                    // the first sub-item is drawn in these views.
                    RectangleF rect3 = new RectangleF
                        (
        (newLvi.Bounds.Left + 2 * leftMargin + smallIconWidth),
        (newLvi.Bounds.Top + 1),
        newLvi.Bounds.Width,
        (newLvi.Bounds.Height - 2)
                        );
                    drawRect.Add(rect3);
                    break;
                case System.Windows.Forms.View.Details:
                    // Details view reads Columns[0], so this view needs at least one column.
                    RectangleF rect4 = new RectangleF
                        (
        newLvi.Bounds.Left + leftMargin + smallIconWidth,
        newLvi.Bounds.Top,
        (this.Columns[0].Width - leftMargin - smallIconWidth),
        newLvi.Bounds.Height
                        );
                    drawRect.Add(rect4);

                    //记录前面各列的宽度
                    float totalColWidth = this.Columns[0].Width;
                    // Details columns are placed from the running sum of earlier column widths,
                    // shifted by the item's left edge when scrolled; sub-items past the last
                    // column are not drawn.
                    for (int i = 1; i <= newLvi.SubItems.Count - 1 && i < this.Columns.Count; i++)
                    {
                        // Example: columns 120 and 80 wide put sub-item 1 at Left+124 with width
                        // 76. The running sum then becomes 200.
                        rect4 = new RectangleF
                            (
            newLvi.Bounds.Left + totalColWidth + leftMargin,
            newLvi.Bounds.Top,
            (this.Columns[i].Width - leftMargin),
            newLvi.Bounds.Height
                            );
                        drawRect.Add(rect4);
                        totalColWidth += this.Columns[i].Width;
                    }
                    break;
            }//switch

            // In Details view this item color is used for every column. The other views switch the
            // brush to each sub-item's own ForeColor.
            SolidBrush subBrush = new SolidBrush(newLvi.ForeColor);

            //绘制子项文本
            for (int i = 0; i <= drawRect.Count - 1; i++)
            {
                ListViewItem.ListViewSubItem subItem = newLvi.SubItems[i];
                if (this.View != System.Windows.Forms.View.Details)
                {
                    subBrush.Color = subItem.ForeColor;
                }
                StringFormat format = new StringFormat();
                // LargeIcon text is centered under the icon and starts at the top. All other views
                // left-align the text and center it vertically in its row.
                if (this.View == System.Windows.Forms.View.LargeIcon)
                {
                    format.Alignment = StringAlignment.Center;
                    format.LineAlignment = StringAlignment.Near;
                }
                else
                {
                    format.Alignment = StringAlignment.Near;
                    format.LineAlignment = StringAlignment.Center;
                }

                g.DrawString(subItem.Text, newLvi.Font, subBrush, drawRect[i], format);
                format.Dispose();

                // Only Tile and Details show sub-items, so the other views stop after the first
                // text.
                if ((this.View != System.Windows.Forms.View.Tile) &&
                            (this.View != System.Windows.Forms.View.Details))
                {
                    break;//没有显示子项
                }
            }
            subBrush.Dispose();

            //高亮画点选中的项圆角矩形框
            if (newLvi.Selected)
            {
                // Selected items get the full-color gradient, with a color made from the parent's
                // back color by GetDLColor. This comes before the hover check, so a selected item
                // never shows the hover look.
                DrawHighLightRect(newLvi, g, GetDLColor(this.Parent.BackColor), true);
            }
            else if (newLvi.Equals(this.highLighItem))
            {
                DrawHighLightRect(newLvi);
            }
        }
        #endregion


        //返回背景色反色加深后的颜色，用作选中项的高亮颜色。
        private Color GetDLColor(Color srcColor)
        {
            // Inverts each RGB channel of the source color before making it deeper. Example: a
            // back color of (240,240,240) becomes (15,15,15), which is then passed with factor
            // 2.0. Color.FromArgb with three channels gives an opaque result, so the source alpha
            // is dropped.
            return SharedFunction.GetDeeperColor(Color.FromArgb(255 - srcColor.R, 255 - srcColor.G, 255 - srcColor.B), 2.0f);
        }
    }//End Class
}//End Namepsace
