/*
 * Pairs display text with any object, so a list control that shows ToString() displays the text
 * while carrying the object.
 */
using System;
using System.Windows.Forms; 
using FenteVio.Model; 

namespace FenteVio.Functions
{
    public class ItemData
    {
        public string _item;
        public Object _itemData;

        public ItemData(string item, Object data)
        {
            _item = item;
            _itemData = data;
        }

        public override string ToString()
        {
            return _item;
        }
    }
}
