/// <summary>
/// One element of the disjoint-set forest in ConnectedComponent: its parent (null for a root), its
/// own index, its label, its rank for union by rank and the pixel it stands for.
/// </summary>
public class Node
{
    public Node parent;
    public int index;
    public int Label;
    public int rank;
    public int ActualRow;
    public int ActualCol;
}
