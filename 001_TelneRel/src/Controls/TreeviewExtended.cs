using System;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class TreeviewExtended: TreeView
    {
        #region treeview------------------------------------- 

        public void Clear()
        {
            Nodes.Clear();
        }
        public void AddNode(string parentTag, string tag, string text)
        {
            AddNode(parentTag, tag, text, "", 0);
        }
        public void AddNode(string parentTag, string tag, string text, string toolTipText)
        {
            AddNode(parentTag, tag, text, toolTipText, 0);
        }
        /// <summary>
        /// Adds a node whose Tag holds tag. If a non-empty parentTag matches no node, the new node
        /// is dropped without error. Only root nodes get toolTipText. An index of zero or less
        /// appends at the end rather than inserting at the top.
        /// </summary>
        public void AddNode(string parentTag, string tag, string text, string toolTipText, int index)
        {

            TreeNode _node = new TreeNode();
            _node.Text = text;
            _node.Tag = tag;

            if (!string.IsNullOrEmpty(parentTag))
            {
                TreeNode parentNode = FindNodeByTag(parentTag);
                if (parentNode != null)
                {

                    //add only if doesn't exist
                    bool _exists = false;
                    // Duplicates are refused by tag only among this parent's children; root-level
                    // adds are never checked.
                    foreach (TreeNode n in parentNode.Nodes)
                    {
                        if (n.Tag.ToString() == tag)
                        {
                            _exists = true;
                            break;
                        }
                    }
                    if (!_exists)
                    {
                        if (index <= 0)
                            parentNode.Nodes.Add(_node);
                        else
                            parentNode.Nodes.Insert(index, _node);
                    }
                }
                parentNode = null;
            }
            else
            {
                if (!string.IsNullOrEmpty(toolTipText))
                    _node.ToolTipText = toolTipText;

                if (index <= 0)
                    Nodes.Add(_node);
                else
                    Nodes.Insert(index, _node);
            }
            _node = null;
        }
        /// <summary>
        /// find node route by text
        /// </summary>
        /// <param name="searchText">search text</param>
        /// <returns>node</returns>
        public TreeNode FindNodeByText(string searchText)
        {
            // Depth-first over the roots in order. The first node whose Text matches wins, so
            // equal texts later in the tree are never returned.
            TreeNode foundNode = null;
            TreeNodeCollection nodes = Nodes;

            foreach (TreeNode node in nodes)
            {
                // Search the node and all of its child nodes
                foundNode = FindNodeByTextRecursive(node, searchText);

                // If a node is found then exit the loop
                if (foundNode != null)
                {
                    break;
                }
            }
            nodes = null;
            return foundNode;
        }
        /// <summary>
        /// find node route by its tag value
        /// </summary>
        /// <param name="searchTag">search tag</param>
        /// <returns>node</returns>
        public TreeNode FindNodeByTag(string searchTag)
        {
            TreeNode foundNode = null;
            TreeNodeCollection nodes = Nodes;

            foreach (TreeNode node in nodes)
            {
                // Search the node and all of its child nodes
                foundNode = FindNodeByTagRecursive(node, searchTag);

                // If a node is found then exit the loop
                if (foundNode != null)
                {
                    break;
                }
            }
            nodes = null;
            return foundNode;
        }
        /// <summary>
        /// gets all nodes tags up the given node route
        /// </summary>
        /// <param name="node">last node</param>
        /// <returns>route</returns>
        public string GetNodeTags(TreeNode node)
        {
            // Builds the path from this node up to its root, each tag followed by a slash. E.g.
            // child "b" under root "a": the first pass gives "b/", the second "a/b/".
            string _route = "";

            while (node != null)
            {
                if (_route.StartsWith("/"))
                {
                    _route = node.Tag.ToString() + _route;
                }
                else
                {
                    _route = node.Tag.ToString() + "/" + _route;
                }
                node = node.Parent;
            }
            return _route;
        }
        /// <summary>
        /// get node index.
        /// e.g. root node will have index 0, its first child will have index 1
        /// </summary>
        /// <param name="node">given node</param>
        /// <returns>index</returns>
        public int GetNodeIndex(TreeNode node)
        {
            if (node == null)
                return -1;

            // Counts visible nodes from the first root, so the result depends on which nodes are
            // expanded. A node inside a collapsed parent is never reached and gives -1.
            TreeNode tNode = node.TreeView.Nodes[0];
            int nodeIndex = 0;
            while (true)
            {
                // NextVisibleNode is null past the last visible node.
                if (tNode == null)
                    return -1;
                if (tNode == node)
                    break;

                tNode = tNode.NextVisibleNode;
                nodeIndex++;
            }

            return nodeIndex;
        }
        /// <summary>
        /// search for node by text search in all tree nodes
        /// </summary>
        /// <param name="treeNode">node</param>
        /// <param name="searchText">search text</param>
        /// <returns></returns>
        private TreeNode FindNodeByTextRecursive(TreeNode treeNode, string searchText)
        {
            if (treeNode.Text == searchText)
                return treeNode;
            else
            {
                foreach (TreeNode childNode in treeNode.Nodes)
                {
                    if (childNode.Text == searchText)
                        return childNode;

                    TreeNode foundNode = FindNodeByTextRecursive(childNode, searchText);
                    if (foundNode != null)
                        return foundNode;
                }
            }
            return null;
        }
        /// <summary>
        /// search for node by its tag name in all tree nodes
        /// </summary>
        /// <param name="treeNode">node</param>
        /// <param name="searchTag">search tag</param>
        /// <returns></returns>
        private TreeNode FindNodeByTagRecursive(TreeNode treeNode, string searchTag)
        {
            if (treeNode.Tag.ToString() == searchTag)
                return treeNode;
            else
            {
                foreach (TreeNode childNode in treeNode.Nodes)
                {
                    //try getting the node tags up till the root node (this way we can get nodes with the same
                    //name, who are on a different place in the tree
                    //here we use tag insted of Text property, because text can change in certain cases and will
                    //not return us a node (e.g. clicking review tree nodes with numbers)
                    string _routeRoot = GetNodeTags(childNode);
                    // A child matches by its own tag or by its full path with or without the
                    // trailing slash, e.g. "a/b" or "a/b/". This tells apart children that share a
                    // tag under different parents. The starting node itself is compared by tag
                    // alone above.
                    if (childNode.Tag.ToString() == searchTag || _routeRoot == searchTag || _routeRoot == searchTag + "/")
                        return childNode;

                    TreeNode foundNode = FindNodeByTagRecursive(childNode, searchTag);
                    if (foundNode != null)
                        return foundNode;
                }
            }
            return null;
        }


        #endregion
    }
}
