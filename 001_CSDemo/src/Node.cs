/*
 * Models one entry of an outline tree with text, tag, sibling links, a child collection made on
 * demand and two cached counts that the child collection keeps current. AbsIndex and FindNode map
 * between a node and its 1-based depth-first position, and the FindPrev/Next methods skip nodes
 * hidden under a collapsed ancestor. Moves insert a copy with a new key at the target and remove
 * the original.
 */
using System;

namespace CSDemo
{
	internal class Node
	{
		private string mstrKey, mstrText, mstrTag;
		private bool mblnExpanded;
		/// <summary>
		/// ChildrenCount counts all descendants, not just direct children. VisibleNodesCount is 1
		/// for the node plus each child's visible count while expanded, so a collapsed node or a
		/// leaf holds 1.
		/// </summary>
		private int mintChildrenCount, mintVisibleNodesCount, mintLevel;
		private Nodes mobjNodes;
		private Node mobjParent;
		private Node mobjPrevNode, mobjNextNode;
		
		/// <summary>
		/// This is the 1-based position in depth-first order from the root: 1 for the node, plus 1
		/// + ChildrenCount for each earlier sibling, plus the parent's AbsIndex. Example: if the
		/// root's first child has 3 descendants, the second child gets 1 + (1 + 3) + 1 = 6.
		/// </summary>
		internal int AbsIndex
		{
			get
			{
				int RetVal=0;
				Node Node = null;

				Node = this;
				RetVal = 1;

				while(true)
				{
					if(Node.PrevNode == null) 
					{
						if (mobjParent == null) break;
						RetVal += mobjParent.AbsIndex;
						break;
					}
					else
					{
						Node = Node.PrevNode;
						RetVal +=  1 + Node.ChildrenCount;
					}
				}

				return RetVal;
			}
		}

		internal Node PrevNode
		{
			get {return mobjPrevNode;}
			set {mobjPrevNode = value;}
		}
	
		internal Node NextNode
		{
			get {return mobjNextNode;}
			set {mobjNextNode = value;}
		}

		internal Node Root
		{
			get
			{
				if (mobjParent == null)
					return this;
				else
					return mobjParent.Root;
			}
		}

		internal int VisibleNodesCount
		{
			get { return mintVisibleNodesCount;}
		}
		
		public Node Parent
		{
			get {return mobjParent;}
			set {mobjParent = value;}
		}

		public int Level
		{
			get {return mintLevel;}
		}

		public string Key
		{
			get { return mstrKey;}
			set { mstrKey = value;}
		}

		public string Text
		{
			get { return mstrText;}
			set { mstrText = value;}
		}

		public string Tag
		{
			get { return mstrTag;}
			set { mstrTag = value;}
		}

		public bool HasChildren
		{
			get 
			{
				if (mobjNodes == null)
					return false;
				else
					return true;
			}
		}

		public Nodes Nodes
		{
			get
			{
				if (mobjNodes == null)
				{
					mobjNodes = new Nodes(this);
				}
				return mobjNodes;
			}
		}

		public bool Expanded
		{
			get { return mblnExpanded;}
		}

		/// <summary>
		/// Walks up Level ancestors, and any collapsed one hides this node. The root has level 0
		/// and Collapse ignores it, so the root is always visible.
		/// </summary>
		public bool Visible
		{
			get
			{
				if (mintLevel == 0) return true;
				Node Node = null;
				Node = mobjParent;
				for(int i = mintLevel; i >=1; i = i - 1)
				{
					if (!Node.Expanded) return false;
					Node = Node.Parent;
				}
				return true;
			}
		}

		public int ChildrenCount
		{
			get { return mintChildrenCount;}
		}
		
		/// <summary>
		/// Rebuilds SourceNode's child subtree under TargetNode, copying text, tag and collapsed
		/// state, but every copy gets a fresh key. Collapsing a target before adding its children
		/// keeps its visible count at 1.
		/// </summary>
		private void CopyNode(Node SourceNode, Node TargetNode)
		{
			if (!SourceNode.Expanded)
				TargetNode.Collapse();
			
			if (SourceNode.ChildrenCount > 0)
			{
				Node NewNode;
							
				for(Node Child = SourceNode.Nodes.FirstNode; Child != null; Child = Child.NextNode)
				{
					NewNode = TargetNode.Nodes.Add(Child.Text, Child.Tag);
					if (!Child.Expanded)
						NewNode.Collapse();

					CopyNode(Child, NewNode);
				}
			}		
		}

		internal void UpdateChindrenCount(int diff)
		{
			mintChildrenCount += diff;
			if (mobjParent != null)	mobjParent.UpdateChindrenCount(diff);
		}

		/// <summary>
		/// The change stops rising at the first collapsed ancestor, because a collapsed node's
		/// count stays 1 whatever lies below it.
		/// </summary>
		internal void UpdateVisibleNodesCount(int diff)
		{
			mintVisibleNodesCount += diff;
			if (mobjParent != null && mobjParent.Expanded) mobjParent.UpdateVisibleNodesCount(diff);
		}

		internal Node FindNextVisibleNode()
		{
			return FindNextVisibleNode(false);
		}

		/// <summary>
		/// The outermost collapsed ancestor, if any, is what is shown, so the search restarts from
		/// it. FindNext true skips this node's own children when climbing back from a last child,
		/// and a last node at level 1 ends the walk with null.
		/// </summary>
		internal Node FindNextVisibleNode(bool FindNext)
		{
			Node CollapsedNode = null;
			if (this.mintLevel > 0)
			{
				Node Node = null;
				Node = mobjParent;
				for(int i = mintLevel; i >= 1; i--)
				{
					if (!Node.Expanded) CollapsedNode = Node;
					Node = Node.Parent;
				}
			}
			if (CollapsedNode != null)
				return CollapsedNode.FindNextVisibleNode();
			else if (!FindNext && mblnExpanded && mintChildrenCount > 0)
				return mobjNodes.FirstNode;
			else if (mobjNextNode == null)
			{
				if (mobjParent == null | mintLevel == 1)
					return null;
				else
					return mobjParent.FindNextVisibleNode(true);
			}
			else
				return mobjNextNode;
		}

		internal Node FindLastVisibleChildNode()
		{
			if (mintVisibleNodesCount == 1)
				return this;
			else
			{
				return mobjNodes.LastNode.FindLastVisibleChildNode();
			}
		}

		/// <summary>
		/// Mirrors FindNextVisibleNode: a hidden node maps to its outermost collapsed ancestor.
		/// Otherwise the result is the previous sibling's deepest visible descendant, or the parent
		/// when this is a first child.
		/// </summary>
		internal Node FindPrevVisibleNode()
		{
			Node CollapsedNode = null;
			if (this.mintLevel > 0)
			{
				Node Node = null;
				Node = mobjParent;
				for(int i = mintLevel; i >= 1; i--)
				{
					if (!Node.Expanded) CollapsedNode = Node;
					Node = Node.Parent;
				}
			}
			if (CollapsedNode != null)
				return CollapsedNode;
			else if (mobjPrevNode != null)
				return mobjPrevNode.FindLastVisibleChildNode();
			else if (mobjParent == null)
				return null;
			else 
				return mobjParent;
		}

		
		public Node()
		{
			mstrKey = "";
			mstrText = "";
			mstrTag = "";
			mintLevel = 0;
			mblnExpanded = true;
			mintChildrenCount = 0;
			mintVisibleNodesCount = 1;
		}

		public Node(string Key, string Text, string Tag, int Level, Node Parent)
		{
			this.mstrKey = Key;
			this.mstrText = Text;
			this.mstrTag = Tag;
			this.mintLevel = Level;
			this.mobjParent = Parent;
			this.mblnExpanded = true;
			this.mintChildrenCount = 0;
			this.mintVisibleNodesCount = 1;
		}

		public void Collapse()
		{
			if (mintLevel == 0 || !mblnExpanded) return;

			mblnExpanded = false;
			this.UpdateVisibleNodesCount(1 - mintVisibleNodesCount);
		}

		public void Expand()
		{
			if (mblnExpanded) return;

			mblnExpanded = true;
			if (mobjNodes != null) 
			{
				for(int i = 0 ; i < mobjNodes.Count() ; i++)
				{
					this.UpdateVisibleNodesCount(mobjNodes.GetByIndex(i).VisibleNodesCount);
				}
			}
		}

		public void ExpandAll()
		{
			this.Expand();
			if (mobjNodes != null)
			{
				for(int i = 0 ; i < mobjNodes.Count() ; i++)
				{
					mobjNodes.GetByIndex(i).ExpandAll();
				}
			}
		}

		/// <summary>
		/// Makes the node the next sibling of its parent, and a child of the root stays put. The
		/// node object itself is removed, so callers holding it or its key must look up the copy.
		/// </summary>
		public void LevelUp()
		{
			if (mobjParent.Parent == null) return;

			Node NewNode = mobjParent.Parent.Nodes.InsertAfter(mobjParent.Key, mstrText, mstrTag);
			CopyNode(this, NewNode);
		
			mobjParent.Nodes.Remove(mstrKey);
		}

		/// <summary>
		/// Makes the node the last child of its previous sibling, and a first child stays put.
		/// </summary>
		public void LevelDown()
		{
			if (mobjPrevNode == null) return;
			
			Node NewNode = mobjPrevNode.Nodes.Add(mstrText, mstrTag);
			CopyNode(this, NewNode);
		
			mobjParent.Nodes.Remove(mstrKey);
		}

		public void MoveUp()
		{
			if (mobjPrevNode == null) return;

			Node NewNode = mobjParent.Nodes.InsertBefore(mobjPrevNode.Key, mstrText, mstrTag);
			CopyNode(this, NewNode);
		
			mobjParent.Nodes.Remove(mstrKey);
		}

		public void MoveDown()
		{
			if (mobjNextNode == null) return;

			Node NewNode = mobjParent.Nodes.InsertAfter(mobjNextNode.Key, mstrText, mstrTag);
			CopyNode(this, NewNode);
		
			mobjParent.Nodes.Remove(mstrKey);
		}
		
		/// <summary>
		/// Index counts this node as 1, then its descendants, then later siblings and their
		/// subtrees. Example: with 3 descendants, FindNode(6) sets i to 5, skips the subtree
		/// leaving 2, and asks the next sibling for position 2.
		/// </summary>
		public Node FindNode(int Index)
		{
			Node RetVal = null;

			if (Index == 1)
				return this;
			else
			{
				int i = Index - 1;

				if (ChildrenCount >= i)
					RetVal = Nodes.FirstNode.FindNode(i);
				else
				{
					i = i - ChildrenCount;
					if (NextNode == null)
						RetVal = null;
					else
						RetVal = NextNode.FindNode(i);
				}
			}

			return RetVal;
		}
	}
}
