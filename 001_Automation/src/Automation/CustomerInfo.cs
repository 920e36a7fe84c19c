/*
 * Holds a customer organization's details: a name, an optional parent, a type, a numeric code and
 * four optional location codes. A new instance starts with everything null or zero. LoadFile fills
 * it by decrypting a file under GlVariables.ServerPath into a string array and reading eight
 * positional fields from it. A failure while loading makes the application exit, so the object is
 * populated only when the program keeps running. The two nested enums name organization codes and
 * customer kinds.
 */
using System;
using Automation;

namespace Automation
{
    public class CustomerInfo
    {
        /// <summary>
        /// Maps organization names to numeric codes; names ending in a number use that number as
        /// their value, so فارس_فسا_شهرداری_8 is 8. ک_ب_هواشناسی_206 and مرکزی_اراک_آتشنشانی_206
        /// both have the value 206, so a cast of 206 equals both members and its ToString shows
        /// just one of the names.
        /// </summary>
        public enum Organization
        {
            Ostandari_Fars = 1,
            Uni_Medical_Fasa = 6,
            Estahban_Shahr = 9,
            فارس_نورآباد_شهرداری_67 = 67,
            فارس_فراشبند_شهرداری_68 = 68,
            فارس_دارایی_121 = 121,
            فارس_فسا_شهرداری_8 = 8,
            ChaharMahal_Ostandari = 101,
            چهارمحال_شهرداری_گندمان_199 = 199,
            چهارمحال_شهرداری_شهرکیان_150 = 150,
            چهارمحال_شهرداری_باباحیدر_151 = 151,
            لرستان_شهرداری_دورود_306 = 306,
            لرستان_شهرداری_دورود_فضای_سبز_316 = 316,
            لرستان_شهرداری_دورود_آتشنشانی_317 = 317,
            Lorestan_Shahrdari_Alashtar = 303,
            Lorestan_Shahrdari_Markazi = 304,
            لرستان_فضای_سبز_بروجرد_307 = 307,
            لرستان_شهرداری_بروجرد_308 = 308,
            لرستان_شهرداری_پلدختر_360 = 360,
            لرستان_شهرداری_چالان_چولان1_310 = 310,
            لرستان_شهرداری_چالان_چولان2_311 = 311,
            لرستان_شهرداری_چالان_چولان_312 = 312,
            Shahrdari_Andimeshk = 601,
            خوزستان_شهرداری_شوش_602 = 602,
            ک_ب_پاتاوه_شهرداری_202 = 202,
            ک_ب_یاسوج_شهرداری_203 = 203,
            ک_ب_یاسوج_دادگستری_205 = 205,
            ک_ب_هواشناسی_206 = 206,
            ک_ب_دانشگاه_یاسوج_201 = 201,
            ک_ب_میراث_یاسوج_220 = 220,
            ک_ب_شهرداری_باشت_271 = 271,
            ک_ب_شهرداری_دهدشت_235 = 235,
            Otoboosrani_Kerman = 801,
            Jiroft_Shahr = 802,
            مرکزی_اراک_شهرداری_401 = 401,
            مرکزی_کمیجان_شهرداری_402 = 402,
            مرکزی_سنجان_شهرداری_403 = 403,
            مرکزی_اراک_آتشنشانی_206 = 206,
            Kordestan_Shahrdari_Sanandaj = 501,
            EeLam_Shahr = 701,
            EeLam_Shahr_Loomar = 702,
            سیستان_صنایع_700 = 700,
        }

        /// <summary>
        /// Customer kinds are numbered implicitly from 0 to 4 in declaration order; LoadFile casts
        /// the integer in field 5 straight to this type.
        /// </summary>
        public enum CustomerType
        {
            استانداری,
            شهرداری_بخش_خصوصی,
            دانشگاه_غیرپزشکی,
            دانشگاه_علوم_پزشکی,
            هواشناسی
        }

        /// <summary>
        /// Location codes default to null and stay null when the loaded file marks them with the
        /// text NaN.
        /// </summary>
        private long? province = null;
        public long? Province
        {
            get => province;
            set => province = value;
        }

        private long? city = null;
        public long? City
        {
            get => city;
            set => city = value;
        }

        private long? part = null;
        public long? Part
        {
            get => part;
            set => part = value;
        }

        private long? village = null;
        public long? Village
        {
            get => village;
            set => village = value;
        }

        private string organizationName = null;
        public string OrganizationName
        {
            get => organizationName;
            set => organizationName = value;
        }

        private string parentOrganization = null;
        public string ParentOrganization
        {
            get => parentOrganization;
            set => parentOrganization = value;
        }

        private CustomerType organizationType;
        public CustomerType OrganizationType
        {
            get => organizationType;
            set => organizationType = value;
        }

        private int organizationCode;
        public int OrganizationCode
        {
            get => organizationCode;
            set => organizationCode = value;
        }

        public CustomerInfo()
        {
        }

        /// <summary>
        /// Reads fields by position: 0 is the name; 1 to 4 are province, city, part and village; 5
        /// is the type ordinal; 6 is the parent organization; 7 is the code. If the file has fewer
        /// than eight entries, loading ends in the outer catch.
        /// </summary>
        public void LoadFile()
        {
            try
            {
                string[] Data = null;
                // Decrypt fills Data through the ref argument; if Data is left null, the indexing
                // below throws and the outer catch exits the application.
                Cryptographer.Decrypt(GlVariables.ServerPath + "\\0_0_3_.dll", ref Data, "DECRYPTION_KEY_PLACEHOLDER");
                // Only the name is trimmed; the parent organization at index 6 is stored as read.
                organizationName = Data[0].Trim();
                // Each location field is either the literal NaN, which gives null, or a number for
                // long.Parse; "71" gives 71, while text such as "x" throws and leads to exit.
                if (Data[1] != "NaN")
                {
                    province = long.Parse(Data[1]);
                }
                else
                {
                    province = null;
                }
                if (Data[2] != "NaN")
                {
                    city = long.Parse(Data[2]);
                }
                else
                {
                    city = null;
                }
                if (Data[3] != "NaN")
                {
                    part = long.Parse(Data[3]);
                }
                else
                {
                    part = null;
                }
                // Village has its own catch, so a bad value such as "abc" leaves village unchanged
                // and loading goes on. A missing index 4 still leads to exit once index 5 is read.
                try
                {
                    if (Data[4] != "NaN")
                    {
                        village = long.Parse(Data[4]);
                    }
                    else
                    {
                        village = null;
                    }
                }
                catch { }

                // The enum cast accepts any integer: "2" gives دانشگاه_غیرپزشکی, while "7" gives
                // an unnamed value of 7.
                organizationType = (CustomerType)int.Parse(Data[5]);
                parentOrganization = Data[6];
                organizationCode = GlUtils.Cnv2Int(Data[7]);
            }
            catch (Exception)
            {
                // Exit asks the application to close and then returns, so this method returns
                // normally with whatever fields were already set.
                System.Windows.Forms.Application.Exit();
            }
        }
    }
}
