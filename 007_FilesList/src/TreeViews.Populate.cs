/*
 * Copies a file or folder into the directory that a tree node maps to, adds a node for the copy,
 * and fills nodes from a folder on disk. PopulateNode reads its settings from MenuLabels: index 1
 * is the copy source, index 2 the base name, and index 3 a suffix that, when non-empty, selects
 * the file branch. Index 0 decides where the new node is attached. The shared CachedText field is
 * cleared and then built by AppendNodeText into the path under BasePath. Names are made unique by
 * ExtractName or ComposeFullPath, and a copied folder is expanded by AddDirectoryNodes.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FilesList
{
    public partial class TreeViews : System.Windows.Forms.TreeView
    {
        #region 根据路径创建树

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void PopulateNode(TreeNode n)
        {
            int level = GetTreeNodeLevel(n);
            // The count must equal the node level or exceed it by one; otherwise a message is
            // shown, but the method still carries on.
            int count = TextToInt2(TemplateGrid, MenuLabels[0]);
            if (!(count >= level && count <= level + 1))
                ShowMessage(AppStrings.StringLookup.GetString(1948));

            string name = "";
            string path = "";
            CachedText = "";

            if (!StringEquals(MenuLabels[3], ""))
            {
                // Root nodes (level 0) cannot receive a file, so nothing is copied or added.
                if (level < 1)
                    return;
                if (StringEquals(GetTreeNodeName(n), AppStrings.StringLookup.GetString(1976)))
                    n = (TreeNode)GetTreeNodeParent(n);
                AppendNodeText(this, n);
                name = ComposeFullPath((string)ConcatThreeObjects(BasePath, CachedText, AppStrings.StringLookup.GetString(1988)), MenuLabels[2], MenuLabels[3]);
                string[] parts = new string[5];
                parts[0] = BasePath;
                parts[1] = CachedText;
                parts[2] = AppStrings.StringLookup.GetString(1994);
                parts[3] = name;
                parts[4] = MenuLabels[3];
                path = (string)ConcatStringArray(parts);
                // The source file is MenuLabels[1] plus the suffix, and the target is the unique
                // path built above.
                CopyFile(ConcatTwoObjects(MenuLabels[1], MenuLabels[3]), path);
            }
            else
            {
                AppendNodeText(this, n);
                if (count != level)
                {
                    CachedText = (string)ConcatTwoObjects(CachedText, AppStrings.StringLookup.GetString(1970));
                }
                else
                {
                    int separatorIndex = IndexOfText(CachedText, AppStrings.StringLookup.GetString(1964));
                    // Keeps CachedText up to and including the first separator match.
                    CachedText = (string)SubstringRange(CachedText, 0, separatorIndex + 1);
                }
                name = ExtractName((string)ConcatTwoObjects(BasePath, CachedText), MenuLabels[2]);
                path = (string)ConcatThreeObjects(BasePath, CachedText, name);
                CopyFolder(MenuLabels[1], path, "");
            }

            TreeNode newNode = new TreeNode();
            SetNodeText(newNode, name);
            SetNodeName(newNode, path);
            int imageLevel = GetTreeNodeLevel(n);
            // Folder nodes always use image level 3, so they get images 6 and 7. A file under a
            // level-2 node gets 4 and 5.
            if (StringEquals(MenuLabels[3], ""))
                imageLevel = 3;
            SetImageIndex(newNode, imageLevel * 2);
            SetSelectedImageIndex(newNode, imageLevel * 2 + 1);

            bool keepParent;
            if (!StringEquals(MenuLabels[0], AppStrings.StringLookup.GetString(2000)))
                keepParent = true;
            else
                keepParent = !StringEquals(MenuLabels[3], "");
            // Only when MenuLabels[0] matches the lookup string and a folder was copied does the
            // node move up to its parent.
            if (!keepParent)
                n = (TreeNode)GetTreeNodeParent(n);

            if (!StringEquals(MenuLabels[0], AppStrings.StringLookup.GetString(2006)))
                AddNode(GetChildNodes(n), newNode);
            else
                AddNode(GetNodes(this), newNode);

            if (StringEquals(MenuLabels[3], ""))
                AddDirectoryNodes(newNode, path);
            // The source is cleared so the next call does not copy it again.
            MenuLabels[1] = "";
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private string ExtractName(string n, string o)
        {
            // The suffix is appended before the first check, so the name always gains at least one
            // suffix. With base "X" and suffix "s", it tries "Xs", then "Xss", until no such
            // directory exists.
            do
            {
                o = (string)ConcatTwoObjects(o, AppStrings.StringLookup.GetString(2012));
            }
            while (DirectoryExists(ConcatTwoObjects(n, o)));
            return o;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private string ComposeFullPath(string n, string o, string z)
        {
            // This works like ExtractName, but it tests for a file made from the prefix, the name
            // and the suffix in z.
            do
            {
                o = (string)ConcatTwoObjects(o, AppStrings.StringLookup.GetString(2022));
            }
            while (FileExists(ConcatThreeObjects(n, o, z)));
            return o;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool AddDirectoryNodes(TreeNode n, string o)
        {
            if (!DirectoryExists(o))
                return false;

            DirectoryInfo z = new DirectoryInfo(o);
            // A missing directory, or one with no subfolders and no files matching the pattern,
            // adds nothing and returns false.
            if (((Array)GetSubDirectories(z)).Length + ((Array)GetDirectoryFiles(z, AppStrings.StringLookup.GetString(2032))).Length == 0)
                return false;

            int level = GetTreeNodeLevel(n);
            int index = -1;
            DirectoryInfo[] directories = (DirectoryInfo[])GetSubDirectories(z);
            for (int i = 0; i < directories.Length; i++)
            {
                DirectoryInfo directory = directories[i];
                // The index is this directory's position among the nodes added here. It equals the
                // new node's position in n's children only when n had no children before the call.
                index++;
                TreeNode directoryNode = new TreeNode();
                SetNodeText(directoryNode, GetName(directory));
                SetNodeName(directoryNode, ReplaceText(GetFullName(directory), BasePath, ""));
                SetToolTipText(directoryNode, GetName(directory));
                // Child nodes sit one level below n, so they use images (level+1)*2 and that plus
                // one.
                SetImageIndex(directoryNode, level * 2 + 2);
                SetSelectedImageIndex(directoryNode, level * 2 + 3);
                AddNode(GetChildNodes(n), directoryNode);
                AddDirectoryNodes((TreeNode)GetTreeNodeAt(GetChildNodes(n), index), (string)ConcatThreeObjects(o, AppStrings.StringLookup.GetString(2046), GetName(directory)));
            }

            FileInfo[] files = (FileInfo[])GetDirectoryFiles(z, AppStrings.StringLookup.GetString(2052));
            for (int i = 0; i < files.Length; i++)
            {
                FileInfo file = files[i];
                if (!StringEquals(GetExtension(GetName(file)), AppStrings.StringLookup.GetString(2066)))
                    continue;
                TreeNode fileNode = new TreeNode();
                // Drops the last four characters of the file name, so a ten-character name shows
                // as its first six.
                SetNodeText(fileNode, SubstringRange(GetName(file), 0, GetStringLength(GetName(file)) - 4));
                SetNodeName(fileNode, ReplaceText(GetFullName(file), BasePath, ""));
                SetToolTipText(fileNode, GetNodeText(fileNode));
                PrepareFileNode(fileNode);
                // File nodes use images 6 and 7 at every depth.
                SetImageIndex(fileNode, 6);
                SetSelectedImageIndex(fileNode, 7);
                AddNode(GetChildNodes(n), fileNode);
            }
            return true;
        }

        #endregion
    }
}
