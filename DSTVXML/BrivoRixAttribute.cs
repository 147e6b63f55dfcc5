/*
 * Holds one typed attribute for a piece: its kind, an integer location, its text, and an optional
 * replacement text. Type, Location and Data can be changed later, but the replacement text can
 * only be set through the four-argument constructor; with the three-argument one it stays empty.
 */
using System;

namespace DSTVXML
{
    //Represents a per piece MIS Attribute
    public class BrivoRixAttribute
    {
        //Attribute Types
        public enum AttributeType
        {
            /// <summary>
            /// Zero value, so an AttributeType that is never assigned reads as Unknown.
            /// </summary>
            Unknown = 0,
            ContractName = 1,
            Quantity = 2,
            ItemName = 3,
            Grade = 4,
            Drawing = 5,
            Mark = 6,
            MarkItem = 7,
            ScribeText = 8,
            ScribeXLocation = 9,
            ScribeYLocation = 10,
            OffloadCode = 11
        }

        //Constructor
        public BrivoRixAttribute(AttributeType type, int location, string data)
        {
            mType = type;
            mLocation = location;
            mData = data;
        }
        //Constructor2
        public BrivoRixAttribute(AttributeType type, int location, string data, string newData)
        {
            mType = type;
            mLocation = location;
            mData = data;
            mNewData = newData;
        }

        //Variables
        private AttributeType mType;
        /// <summary>
        /// These initializers run before either constructor body, so the arguments always replace
        /// them, except mNewData under the three-argument constructor.
        /// </summary>
        private int mLocation = -1;
        private string mData = string.Empty;
        private string mNewData = string.Empty;

        //Publics
        public AttributeType Type
        {
            get { return mType; }
            set { mType = value; }
        }
        public int Location
        {
            get { return mLocation; }
            set { mLocation = value; }
        }
        public string Data
        {
            get { return mData; }
            set { mData = value; }
        }
        public string NewData
        {
            // Read-only, so the replacement text is fixed once the object is built.
            get { return mNewData; }
        }




    }
}
