/*
 * Tree contract: parent link, child and sibling arrays, and an ID.
 */
using System;

namespace Datenmodell_EdmManager
{
    public interface Node
    {
        Node[] Children { get;}
        Node Parent { get; set; }
        Node[] Siblings { get;}
        String ID { get;}
    }
}
