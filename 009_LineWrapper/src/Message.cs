/*
 * Plain data holder for one message: sender name, text, time, a picture and optional attached
 * media, with no behavior of its own.
 */
using System;
using System.Drawing;

namespace LineWrapper {
    public class Message {
        public string Guid { get; set; }
        public string Name { get; set; }
        public string Text { get; set; }
        public DateTime Datetime { get; set; }
        public Image Picture { get; set; }
        public Media Media { get; set; }
        public Message() {}
    }
}
