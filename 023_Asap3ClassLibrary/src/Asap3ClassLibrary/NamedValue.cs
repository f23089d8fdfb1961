/*
 * Pairs a fixed short id and string name, both set only by the constructor, with a short value
 * that callers may read and overwrite later.
 */
namespace Asap3ClassLibrary
{
    internal class NamedValue
    {
        private short id;

        private string name;

        private short value;

        /// <summary>
        /// Stores the arguments unchecked, so a null name is kept as given.
        /// </summary>
        public NamedValue(short id,string name,short value){
            this.id = id;
            this.name = name;
            this.value = value;
        }

        public short Value{
            get{
                return value;
            }
            set{
                this.value = value;
            }
        }

        public short Id{
            get{
                return id;
            }
        }

        public string Name{
            get{
                return name;
            }
        }
    }
}
