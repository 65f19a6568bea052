/*
 * Holds one search result's id and type; Name is assigned after construction.
 */
using System;

namespace Weather {
    public class LocationNode {
        public string Id, Type, Name;

        public LocationNode(string id, string type) {
            this.Id = id;
            this.Type = type;
        }
    }
}
