/*
 * Holds the direct children of one owner node, keeping them both in a SortedList by key and in a
 * doubly linked chain through PrevNode and NextNode. The chain gives sibling order, and the list
 * gives lookup by key or index. Each insert or removal relinks the chain and then reports the
 * change to the owner so its descendant and visible counts stay current.
 */
using System;
using System.Collections;

namespace CSDemo
{
	internal class Nodes
	{
		private SortedList mobjNodes;
		private Node mOwner;
		private Node mobjFirstNode, mobjLastNode;
		/// <summary>
		/// This counter produces keys N1, N2 and so on. It only grows, so a removed key is not
		/// reused within this collection.
		/// </summary>
		private int mintKey;

		public Node FirstNode
		{
			get {return mobjFirstNode;}
		}

		public Node LastNode
		{
			get {return mobjLastNode;}
		}

		public Node this[object Key]
		{
			get 
			{
				if (mobjNodes.ContainsKey(Key)) 
					return (Node)mobjNodes[Key];
				else
					return null;
			}
		}

		/// <summary>
		/// Indexes follow the SortedList's string order of keys, not sibling order, so N10 sorts
		/// before N2.
		/// </summary>
		public Node GetByIndex(int index)
		{
			if (index < mobjNodes.Count)
				return (Node)mobjNodes.GetByIndex(index);
			else
				return null;
		}

		public Nodes(Node Owner)
		{
			mobjNodes = new SortedList();
			mOwner = Owner;
		}

		public void Dispose()
		{
			Dispose(true);
		}

		public Node Add()
		{
			return Add("","");
		}

		public Node Add(string Text)
		{
			return Add(Text, "");
		}

		/// <summary>
		/// Appends at the tail of the chain. The owner's visible count changes only while the owner
		/// is expanded.
		/// </summary>
		public Node Add(string Text, string Tag)
		{
			mintKey++;
			Node Obj = new Node("N" + System.Convert.ToString(mintKey), Text, Tag, mOwner.Level + 1, mOwner);
			if (mobjNodes.Count == 0)
			{
				mobjFirstNode = Obj;
				mobjLastNode = Obj;
			}
			else
			{
				mobjLastNode.NextNode = Obj;
				Obj.PrevNode = mobjLastNode;
				mobjLastNode = Obj;
			}
	
			mobjNodes.Add(Obj.Key, Obj);
			mOwner.UpdateChindrenCount(1);
			if (mOwner.Expanded) mOwner.UpdateVisibleNodesCount(1);
			
			return Obj;
		}

		public void Add(int Count)
		{
			for(int i=0; i<Count; i++)
			{
				Add();
			}
		}

		/// <summary>
		/// The owner is charged only for the direct children here. The recursive Clear of each
		/// child subtracts the grandchildren through the child's own updates, which still reach
		/// this owner because the child keeps its Parent.
		/// </summary>
		public void Clear()
		{
			if (mobjNodes == null) return;
			if (mobjNodes.Count == 0) return;

			mOwner.UpdateChindrenCount(- mobjNodes.Count);
			if (mOwner.Expanded) mOwner.UpdateVisibleNodesCount(- mobjNodes.Count);

			mobjLastNode = null;
			mobjFirstNode = null;

			for(int i = mobjNodes.Count - 1; i>=0; i--)
			{
				Node Obj = (Node)mobjNodes.GetByIndex(i);
				if (Obj.HasChildren) Obj.Nodes.Clear();
				mobjNodes.RemoveAt(i);
			}	
		}

		public int Count()
		{
			return mobjNodes.Count;
		}

		public Node InsertBefore(string Key, string Text, string Tag)
		{
			mintKey++;

			// Key must name a child in this collection, or CurObj is null and the next line
			// throws.
			Node CurObj = (Node)mobjNodes[Key];
			Node PrevObj = CurObj.PrevNode;

			Node NewObj = new Node("N" + System.Convert.ToString(mintKey), Text, Tag, mOwner.Level + 1, mOwner);
			NewObj.NextNode = CurObj;
			NewObj.PrevNode = PrevObj;
			CurObj.PrevNode = NewObj;

			if (PrevObj != null)
				PrevObj.NextNode = NewObj;
			else
				mobjFirstNode = NewObj;
	
			mobjNodes.Add(NewObj.Key, NewObj);
			mOwner.UpdateChindrenCount(1);
			if (mOwner.Expanded) mOwner.UpdateVisibleNodesCount(1);

			return NewObj;
		}

		public Node InsertAfter(string Key, string Text, string Tag)
		{
			mintKey++;

			Node CurObj = (Node)mobjNodes[Key];
			Node NextObj = CurObj.NextNode;

			Node NewObj = new Node("N" + System.Convert.ToString(mintKey), Text, Tag, mOwner.Level + 1, mOwner);
			NewObj.PrevNode = CurObj;
			NewObj.NextNode = NextObj;
			CurObj.NextNode = NewObj;

			if (NextObj != null)
				NextObj.PrevNode = NewObj;
			else
				mobjLastNode = NewObj;
	
			mobjNodes.Add(NewObj.Key, NewObj);
			mOwner.UpdateChindrenCount(1);
			if (mOwner.Expanded) mOwner.UpdateVisibleNodesCount(1);
			
			return NewObj;
		}	

		public void Remove(object Key)
		{
			if (!mobjNodes.ContainsKey(Key))return;
			Node CurrNode = (Node)mobjNodes[Key];

			// With one node left, removing it empties the chain. Otherwise the neighbours are
			// joined, and the first or last reference moves when the node was at an end.
			if (mobjNodes.Count <=1)
			{
				mobjFirstNode = null;
				mobjLastNode = null;
			}
			else
			{
				if (CurrNode.PrevNode == null)
				{
					mobjFirstNode = CurrNode.NextNode;
					mobjFirstNode.PrevNode = null;
				}
				else
				{
					CurrNode.PrevNode.NextNode = CurrNode.NextNode;
				}

				if (CurrNode.NextNode == null)
				{
					mobjLastNode = CurrNode.PrevNode;
					mobjLastNode.NextNode = null;
				}
				else
				{
					CurrNode.NextNode.PrevNode = CurrNode.PrevNode;
				}
			}

			// Children are cleared first so that their counts are subtracted while the node is
			// still linked to this owner.
			if (CurrNode.HasChildren) CurrNode.Nodes.Clear();

			mobjNodes.Remove(Key);
			mOwner.UpdateChindrenCount(-1);
			if (mOwner.Expanded) mOwner.UpdateVisibleNodesCount(-1);
		}

		public void RemoveAt(int index)
		{
			if (index < 0 || index >= mobjNodes.Count) return;
			Node Obj = (Node)mobjNodes.GetByIndex(index);
			Remove(Obj.Key);
		}

		~Nodes()
		{
			Dispose(false);
		}

		/// <summary>
		/// Dispose(true) also suppresses the finalizer, so the finalizer does not run Dispose a
		/// second time.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			Clear();
			mobjNodes = null;
			if(disposing)
			{
				GC.SuppressFinalize(this);
			}
		}
	}
}
