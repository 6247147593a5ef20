/*
 * Serializable holder pairing a message's text with the font and color used to display it, all set
 * by the constructor.
 */
using System;
using System.Drawing;

namespace FileSend
{
    [Serializable]
    public class MessageNode
    {
        public string msgContent;
        public Font msgFont;
        public Color msgColor;

        public MessageNode(string msgContent, Font msgFont, Color msgColor)
        {
            this.msgContent = msgContent;
            this.msgFont = msgFont;
            this.msgColor = msgColor;
        }
    }    
}
