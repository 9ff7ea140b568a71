/*
 * Model of a postal address made of eight string parts, with value equality, a matching hash, a
 * comma-joined text form and JSON round-tripping through JavaScriptSerializer. Equals and
 * GetHashCode read the same eight properties, so addresses that are equal land in the same hash
 * bucket. ToJSONString writes the public properties, and the string constructor reads them back.
 */
using System;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.WebForms.Model
{
    public class Address
    {
        private string postIndex;
        private string subject;
        private string area;
        private string city;
        private string street;
        private string house;
        private string building;
        private string office;
        /// <summary>
        /// Put after every non-empty part except Office in ToReadblestring.
        /// </summary>
        const string delimiter = ", ";

        //Почтовый индекс
        public string PostIndex
        {
            get { return postIndex; }
            set { postIndex = value; }
        }

        public string Subject
        {
            get { return subject; }
            set { subject = value; }
        }

        public string Area
        {
            get { return area; }
            set { area = value; }
        }

        public string City
        {
            get { return city; }
            set { city = value; }
        }

        public string Street
        {
            get { return street; }
            set { street = value; }
        }

        //Дом
        public string House
        {
            get { return house; }
            set { house = value; }
        }

        //Строение
        public string Building
        {
            get { return building; }
            set { building = value; }
        }

        //Офис
        public string Office
        {
            get { return office; }
            set { office = value; }
        }

        /// <summary>
        /// Only an Address of exactly the same runtime type can be equal, so a derived type never
        /// equals a base instance. The eight-part comparison is left to the typed Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != GetType()) return false;
            return Equals((Address)obj);
        }

        /// <summary>
        /// Ordinal, case-sensitive comparison of all eight parts. Two null parts count as equal,
        /// but a null part and an empty one do not.
        /// </summary>
        public bool Equals(Address other)
        {
            bool result = string.Equals(PostIndex, other.PostIndex) &&
                   string.Equals(Subject, other.Subject) &&
                   string.Equals(Area, other.Area) &&
                   string.Equals(City, other.City) &&
                   string.Equals(Street, other.Street) &&
                   string.Equals(House, other.House) &&
                   string.Equals(Building, other.Building) &&
                   string.Equals(Office, other.Office) ;   
                 
            return result;
        }

        /// <summary>
        /// Преобразует в читабельную строку, счатем что можно игнорировать поля country.
        /// </summary>
        public string ToReadblestring()
        {

            // Example: PostIndex "123", City "A" and Office "7" give "123, A, 7"; null or empty
            // parts are skipped together with their delimiter.
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(PostIndex))
                str.Append(PostIndex + delimiter);
            if (!string.IsNullOrEmpty(Subject))
                str.Append(Subject + delimiter);
            if (!string.IsNullOrEmpty(Area))
                str.Append(Area + delimiter);
            if (!string.IsNullOrEmpty(City))
                str.Append(City + delimiter);
            if (!string.IsNullOrEmpty(Street))
                str.Append(Street + delimiter);
            if (!string.IsNullOrEmpty(House))
                str.Append(House + delimiter);
            if (!string.IsNullOrEmpty(Building))
                str.Append(Building + delimiter);
            if (!string.IsNullOrEmpty(Office))
                str.Append(Office);

            return str.ToString();
        }

        /// <summary>
        /// JavaScriptSerializer writes the eight public properties; the private fields and the
        /// const are not serialized.
        /// </summary>
        public string ToJSONString()
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(this);
        }

        /// <summary>
        /// JavaScriptSerializer builds the temporary Address in the JSON constructor through this
        /// parameterless constructor.
        /// </summary>
        public Address()
        { }



        /// <summary>
        /// Parses the JSON into a temporary Address and copies its eight parts, so any key missing
        /// from the JSON leaves that part null; the parsed object itself is then dropped.
        /// </summary>
        public Address(string JSONString)
        {
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            Address address = serializer.Deserialize<Address>(JSONString);
            Subject = address.Subject;
            Area = address.Area;
            City = address.City;
            Street = address.Street;
            House = address.House;
            Building = address.Building;
            Office = address.Office;
            PostIndex = address.PostIndex;

        }

         /// <summary>
         /// Combines the hashes of all eight parts, so equal addresses share a hash bucket.
         /// </summary>
         public override int GetHashCode()
    {
      // unchecked lets the multiplications wrap on overflow instead of throwing in a checked
      // build.
      unchecked
      {
        // Starts at 17 and folds in each part as hash*31 plus the part's hash, with null adding 0,
        // so the order of parts changes the result. Example with only City set, to hash h: the
        // result is (17*31^4 + h)*31^4, wrapped to 32 bits.
        int hash = 17;
        hash = hash * 31 + (PostIndex != null ? PostIndex.GetHashCode() : 0);
        hash = hash * 31 + (Subject != null ? Subject.GetHashCode() : 0);
        hash = hash * 31 + (Area != null ? Area.GetHashCode() : 0);
        hash = hash * 31 + (City != null ? City.GetHashCode() : 0);
        hash = hash * 31 + (Street != null ? Street.GetHashCode() : 0);
        hash = hash * 31 + (House != null ? House.GetHashCode() : 0);
        hash = hash * 31 + (Building != null ? Building.GetHashCode() : 0);
        hash = hash * 31 + (Office != null ? Office.GetHashCode() : 0);
        return hash;
      }
    }
    }
}
