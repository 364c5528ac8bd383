/*
 * Base tree node. Each instance gets a new GUID string as its ID and keeps its children in an
 * ordered list. addChild sets the child's Parent before storing it. Children returns a copy, and
 * Siblings builds its result from the parent's children with this node removed.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Datenmodell_EdmManager
{
    [Serializable]
    public class NodeImpl : Node
    {
        private Node parent;
        private String id;
        private List<Node> children = new List<Node>();

        public NodeImpl()
        {
            this.parent = null;
            this.id = Guid.NewGuid().ToString();
        }

        public string ID
        {
            get { return this.id; }
        }

        public Node Parent
        {
            get
            {
                return this.parent;
            }
            set { this.parent = value;}
        }

        public Node[] Children
        {
            get
            {
                // Returns a new array, so changing it does not add or remove children.
                return children.ToArray();
            }
        }

        internal void deleteChild(Node nodeToDelete)
        {
            this.children.Remove(nodeToDelete);
        }
        internal void deleteChild(String ID)
        {
            // Find returns null if no child has this ID; Remove(null) then finds nothing, so an
            // unknown ID changes nothing.
            Node ChildTobeDeleted = this.children.Find(x => x.ID == ID);
            this.deleteChild(ChildTobeDeleted);
        }
        public void addChild(Node nodeToAdd)
        {
            // Parent is set first so the child points back to this node before it appears in the
            // list.
            nodeToAdd.Parent = this;
            this.children.Add(nodeToAdd);
        }

        public Node[] Siblings
        {
            get {
                // Precondition: the node must have a parent; on a node whose parent is null this
                // line throws NullReferenceException.
                List<Node> ret = this.parent.Children.ToList();
                ret.Remove((Node)this);
                return ret.ToArray();
            }
        }
    }
}
