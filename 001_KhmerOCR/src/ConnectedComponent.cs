/*
 * Disjoint-set forest over a fixed pool of nodes, used to merge pixel labels. The sized
 * constructor creates every node up front, and AddElement hands them out in order, so an element's
 * index is the order in which it was added. Union links two sets by rank, while FindSet and
 * FindRootLabel walk up to a set's root and flatten the path on the way. numOfSets rises with each
 * added element and drops by one for each Union of two different indices.
 */
using System;

public class ConnectedComponent : IDisposable
{
    /// <summary>
    /// Count of nodes handed out so far; the next AddElement fills nodes[numOfElements].
    /// </summary>
    private int numOfElements;
    private int numOfSets;
    private Node[] nodes;

    public ConnectedComponent(int size)
    {
        this.nodes = new Node[size];
        for (int i = 0; i < size; i++)
        {
            this.nodes[i] = new Node();
        }
        this.numOfElements = 0;
        this.numOfSets = 0;
    }

    /// <summary>
    /// Holds no nodes, so AddElement needs the pool from the sized constructor to have a slot to
    /// fill.
    /// </summary>
    public ConnectedComponent()
    {
        this.nodes = new Node[0];
        this.numOfElements = 0;
        this.numOfSets = 0;
    }

    /// <summary>
    /// Disposes any node that implements IDisposable and drops the array, after which the instance
    /// holds no nodes.
    /// </summary>
    private void ReleaseNodes()
    {
        this.numOfElements = 0;
        this.numOfSets = 0;
        for (int i = 0; i < this.nodes.Length; i++)
        {
            IDisposable node = this.nodes[i] as IDisposable;
            if (node != null)
            {
                node.Dispose();
            }
        }
        this.nodes = null;
    }

    /// <summary>
    /// Works in two passes: it climbs parent links to the root, then repoints every node on the
    /// path straight at the root. For a chain 5 → 3 → 1, FindSet(5) returns 1 and leaves both 5 and
    /// 3 pointing at 1, so later finds take one step.
    /// </summary>
    public int FindSet(int elementIndex)
    {
        Node element = this.nodes[elementIndex];
        Node root = element;
        while (root.parent != null)
        {
            root = root.parent;
        }
        Node current = element;
        while (current != root)
        {
            Node next = current.parent;
            current.parent = root;
            current = next;
        }
        IDisposable disposable = current as IDisposable;
        if (disposable != null)
        {
            disposable.Dispose();
        }
        return root.index;
    }

    /// <summary>
    /// Uses the same root search and path flattening as FindSet, but returns the Label stored on
    /// the root node rather than its index.
    /// </summary>
    public int FindRootLabel(int elementIndex)
    {
        Node element = this.nodes[elementIndex];
        Node root = element;
        while (root.parent != null)
        {
            root = root.parent;
        }
        Node current = element;
        while (current != root)
        {
            Node next = current.parent;
            current.parent = root;
            current = next;
        }
        IDisposable disposable = current as IDisposable;
        if (disposable != null)
        {
            disposable.Dispose();
        }
        return root.Label;
    }

    /// <summary>
    /// Union by rank: the root of lower rank goes under the other. On equal rank, set2 goes under
    /// set1 and set1's rank grows by one. The indices are meant to be roots, as FindSet returns
    /// them. Equal indices change nothing and leave numOfSets as it is.
    /// </summary>
    public void Union(int set1, int set2)
    {
        if (set1 != set2)
        {
            Node first = this.nodes[set1];
            Node second = this.nodes[set2];
            int firstRank = first.rank;
            int secondRank = second.rank;
            if (firstRank > secondRank)
            {
                second.parent = first;
            }
            else if (firstRank < secondRank)
            {
                first.parent = second;
            }
            else
            {
                second.parent = first;
                first.rank = first.rank + 1;
            }
            this.numOfSets = this.numOfSets - 1;
        }
    }

    /// <summary>
    /// Each overload resets the next pooled node as a one-node set whose index is its position,
    /// then raises both counts. The pool size fixed in the constructor is the limit.
    /// </summary>
    public void AddElement(int label, int row, int col)
    {
        int index = this.numOfElements;
        this.nodes[index].parent = null;
        this.nodes[index].Label = label;
        this.nodes[index].index = this.numOfElements;
        this.nodes[index].rank = 0;
        this.nodes[index].ActualRow = row;
        this.nodes[index].ActualCol = col;
        this.numOfElements = this.numOfElements + 1;
        this.numOfSets = this.numOfSets + 1;
    }

    public void AddElement(int label)
    {
        int index = this.numOfElements;
        this.nodes[index].parent = null;
        this.nodes[index].Label = label;
        this.nodes[index].index = this.numOfElements;
        this.nodes[index].rank = 0;
        this.nodes[index].ActualRow = 0;
        this.nodes[index].ActualCol = 0;
        this.numOfElements = this.numOfElements + 1;
        this.numOfSets = this.numOfSets + 1;
    }

    public void AddElement()
    {
        int index = this.numOfElements;
        this.nodes[index].parent = null;
        this.nodes[index].index = this.numOfElements;
        this.nodes[index].Label = 0;
        this.nodes[index].rank = 0;
        this.nodes[index].ActualRow = 0;
        this.nodes[index].ActualCol = 0;
        this.numOfElements = this.numOfElements + 1;
        this.numOfSets = this.numOfSets + 1;
    }

    public int NumOfElements()
    {
        return this.numOfElements;
    }

    public int NumOfSets()
    {
        return this.numOfSets;
    }

    public Node GetNode(int index)
    {
        return this.nodes[index];
    }

    protected virtual void Dispose(bool disposing)
    {
        if (disposing)
        {
            this.ReleaseNodes();
        }
    }

    public void Dispose()
    {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }
}
