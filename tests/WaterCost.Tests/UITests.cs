using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using C1.Win.C1Command;
using UI;
using Xunit;

namespace WaterCost.Tests
{
    // Windows Forms under Mono wants one thread at a time: tests that build forms share this collection.
    [Collection("WinForms")]
    public class UITests
    {
        public UITests()
        {
            // UIResource reads image.resources from the current folder, as the program does from its own.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
        }

        private static List<string> Captions(ToolStrip bar)
        {
            var captions = new List<string>();
            foreach (ToolStripItem item in bar.Items)
                if (!(item is ToolStripSeparator)) captions.Add(item.Text);
            return captions;
        }

        // A page's UIElement gives the standard toolbars, context menu and named commands,
        // with their Chinese captions, images and shortcuts, and a button fires its command.
        [Fact]
        public void UIElementBuildsTheStandardToolbarsAndContextMenu()
        {
            using (var form = new Form())
            {
                var holder = new C1CommandHolder();
                holder.Owner = form;
                var ui = new UIElement(holder);
                var tree = new TextBox();
                form.Controls.Add(tree);
                form.Controls.Add(ui.COMM_GRIDTREETOOLBAR);
                ui.SetContextMenu(tree, ui.COMM_TREETOOLBAR);
                var bar = ui.CustmerToolBar("添加:新增|删除|级别");
                form.Controls.Add(bar);
                form.Show();

                Assert.Equal(new[] { "添加", "删除", "复制", "粘贴", "导入", "导出" }, Captions(ui.COMM_GRIDTOOLBAR));
                var treeCaptions = new[] { "添加", "删除", "同级插入", "下级插入", "升级", "降级", "上移", "下移" };
                Assert.Equal(treeCaptions, Captions(ui.COMM_TREETOOLBAR));
                Assert.Equal(14, Captions(ui.COMM_GRIDTREETOOLBAR).Count);
                Assert.Equal(treeCaptions, Captions(tree.ContextMenuStrip));
                Assert.Equal(Shortcut.CtrlB, ui.COMM_TREE_INSERTBROTHER.Shortcut);
                Assert.Equal(Shortcut.CtrlD, ui.COMM_TREE_MOVEDOWN.Shortcut);
                Assert.Equal(9, ((C1CommandMenu)ui.CommandsTable["级别"]).CommandLinks.Count);

                Assert.Equal(new[] { "新增", "删除", "级别" }, Captions(bar));
                Assert.NotNull(bar.Items[0].Image);
                int added = 0;
                ui.COMM_ADD.Click += (s, e) => added++;
                bar.Items[0].PerformClick();
                Assert.Equal(1, added);
            }
        }

        // The image list holds one picture per name, read from image.resources; padded
        // names are found as well.
        [Fact]
        public void ImageListHoldsThePicturesOfImageResources()
        {
            ImageList list = UIResource.ImageList;
            Assert.Equal(UIResource.ImgName.Length, list.Images.Count);
            Assert.True(UIResourceIndex.help00 < list.Images.Count);
            Assert.NotNull(UIResource.Resource[" PagePeopleMove "]);
        }
    }
}
