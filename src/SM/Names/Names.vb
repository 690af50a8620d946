Namespace SM.Names
''' <summary>
''' Contains SM-related names for <see cref="SMMEObject" />s.
''' </summary>
''' <remarks></remarks>
Public Module Names
#Region "Collection Names"
    ''' <summary>
    ''' The number after COLNAME_ is the collection number that the SNGNAME_, INSNAME_ and SNDNAME_
    ''' constants below reuse as their first index. SNGNAME_10_2 is the second song of the
    ''' collection named by COLNAME_10. Renumbering one table without the others breaks that
    ''' pairing.
    ''' </summary>
    Private Const COLNAME_1 As String = "Common"
    ''' <summary>
    ''' COLNAME_2 to COLNAME_25 continue the list in collection-number order. Each value is the
    ''' exact text GetKnownCollectionName returns for its registered address, with nothing trimmed
    ''' or formatted. As Const members they are fixed at compile time, so editing one changes only
    ''' what callers receive for that one address. Dictionary values may repeat, but all 25
    ''' collection names here differ, so a caller can still tell every collection apart by its name.
    ''' </summary>
    Private Const COLNAME_2 As String = "Title"
    Private Const COLNAME_3 As String = "Empty Crateria"
    Private Const COLNAME_4 As String = "Lower Crateria"
    Private Const COLNAME_5 As String = "Crateria Surface"
    Private Const COLNAME_6 As String = "Brinstar Jungle"
    Private Const COLNAME_7 As String = "Underground Depths"
    Private Const COLNAME_8 As String = "The Fires Of Zebes"
    Private Const COLNAME_9 As String = "Ancient Ruins"
    ''' <summary>
    ''' As a worked lookup, GetKnownCollectionName(&amp;HD5C844, n) finds this constant through the
    ''' Add for &amp;HD5C844 and returns "Maridia". The known branch never touches n, so a caller's
    ''' counter of 7 is still 7 afterwards, and the next unknown collection is still numbered 7.
    ''' </summary>
    Private Const COLNAME_10 As String = "Maridia"
    Private Const COLNAME_11 As String = "Tourian"
    Private Const COLNAME_12 As String = "Mother Brain"
    Private Const COLNAME_13 As String = "Boss Music 1"
    Private Const COLNAME_14 As String = "Boss Music 2"
    Private Const COLNAME_15 As String = "Miniboss"
    Private Const COLNAME_16 As String = "Space Colony"
    Private Const COLNAME_17 As String = "Wrecked Ship"
    Private Const COLNAME_18 As String = "Zebes Explodes"
    Private Const COLNAME_19 As String = "Prologue"
    Private Const COLNAME_20 As String = "Death"
    Private Const COLNAME_21 As String = "Ending Theme"
    Private Const COLNAME_22 As String = "The Last Metroid"
    Private Const COLNAME_23 As String = "The Galaxy"
    ''' <summary>
    ''' The " (Alt.)" suffix keeps this name distinct from COLNAME_14. The two collections' contents
    ''' also overlap. INSNAME_24_1 to INSNAME_24_5 have exactly the text of INSNAME_14_1 to
    ''' INSNAME_14_5, and SNDNAME_24_1 to SNDNAME_24_4 match SNDNAME_14_1 to SNDNAME_14_4. Every
    ''' table is keyed by address, so the repeated texts never collide.
    ''' </summary>
    Private Const COLNAME_24 As String = "Boss Music 2 (Alt.)"
    ''' <summary>
    ''' This one pairs with COLNAME_5 in the same way. INSNAME_25_1 to INSNAME_25_3 and SNDNAME_25_1
    ''' to SNDNAME_25_3 repeat the first three instrument and sample names of collection 5 word for
    ''' word, while their addresses differ.
    ''' </summary>
    Private Const COLNAME_25 As String = "Crateria Surface (Alt.)"

    ''' <summary>
    ''' Keys are exact ROM addresses, with no range or nearest match. An address even one away from
    ''' a listed one gets a generic numbered name. Only Sub New writes this table, and the shared
    ''' constructor finishes before any other thread can use the module, so later concurrent lookups
    ''' only read it.
    ''' </summary>
    Private RomAddressCollectionNamesDict As Dictionary(Of UInt32, String)
#End Region
#Region "Song Names"
    ''' <summary>
    ''' For every collection, the song addresses lie between that collection's address and the next
    ''' collection's address. SNGNAME_2_1 is at &amp;HD1AD9B, between &amp;HD0E20D for COLNAME_2 and
    ''' &amp;HD1B62A for COLNAME_3. A new song address outside that span should be checked against
    ''' its collection number.
    ''' </summary>
    Private Const SNGNAME_1_1 As String = "Samus Appears"
    ''' <summary>
    ''' The two numbers in a constant's name exist only in source. At run time GetKnownSongName sees
    ''' only the address key and the stored string. Renaming or renumbering constants therefore
    ''' changes nothing, as long as each Add still pairs the same address with the same text.
    ''' </summary>
    Private Const SNGNAME_1_2 As String = "Item Fanfare"
    Private Const SNGNAME_1_3 As String = "Item Room"
    Private Const SNGNAME_1_4 As String = "Continue"
    ''' <summary>
    ''' The three parenthesised names are ordinary text to this module. GetKnownSongName returns
    ''' them exactly like any other song name and gives their addresses no separate handling.
    ''' </summary>
    Private Const SNGNAME_1_5 As String = "Special (No Change)"
    Private Const SNGNAME_1_6 As String = "Special (Previous Room)"
    Private Const SNGNAME_1_7 As String = "Special (Mute)"
    Private Const SNGNAME_2_1 As String = "Intro Theme"
    Private Const SNGNAME_2_2 As String = "Title Theme"
    Private Const SNGNAME_3_1 As String = "Crateria Exterior"
    Private Const SNGNAME_3_2 As String = "Crateria Rainstorm"
    Private Const SNGNAME_3_3 As String = "Crateria Interior"
    Private Const SNGNAME_4_1 As String = "Space Pirates Emerge"
    Private Const SNGNAME_4_2 As String = "Statue Chamber"
    ''' <summary>
    ''' Several single-song collections reuse the collection's own text. SNGNAME_5_1 to SNGNAME_9_1,
    ''' SNGNAME_12_1, SNGNAME_15_1, SNGNAME_18_1 to SNGNAME_23_1 and SNGNAME_25_1 each equal the
    ''' COLNAME with the same number. Output that lists a collection next to its song shows the same
    ''' string twice for these.
    ''' </summary>
    Private Const SNGNAME_5_1 As String = "Crateria Surface"
    Private Const SNGNAME_6_1 As String = "Brinstar Jungle"
    Private Const SNGNAME_7_1 As String = "Underground Depths"
    Private Const SNGNAME_8_1 As String = "The Fires Of Zebes"
    Private Const SNGNAME_9_1 As String = "Ancient Ruins"
    Private Const SNGNAME_10_1 As String = "Sandy Desert"
    Private Const SNGNAME_10_2 As String = "Swampy Caverns"
    Private Const SNGNAME_11_1 As String = "Rebuilt Headquarters"
    ''' <summary>
    ''' A name such as "No Music" still counts as known. An address registered with it returns this
    ''' text and leaves the counter alone. An empty value is different: every lookup function treats
    ''' it as unknown. SNGNAME_24_3 differs from this name only by " (Alt.)".
    ''' </summary>
    Private Const SNGNAME_11_2 As String = "No Music"
    Private Const SNGNAME_12_1 As String = "Mother Brain"
    Private Const SNGNAME_13_1 As String = "Boss Confrontation 1"
    Private Const SNGNAME_13_2 As String = "Chozo Statue Awakens"
    Private Const SNGNAME_13_3 As String = "Escape"
    Private Const SNGNAME_14_1 As String = "Boss Confrontation 2"
    Private Const SNGNAME_14_2 As String = "Tension"
    Private Const SNGNAME_15_1 As String = "Miniboss"
    Private Const SNGNAME_16_1 As String = "Approaching The Space Colony"
    Private Const SNGNAME_16_2 As String = "Space Colony"
    Private Const SNGNAME_16_3 As String = "Approaching Zebes"
    Private Const SNGNAME_16_4 As String = "Failed Escape"
    Private Const SNGNAME_17_1 As String = "Wrecked Ship (Dormant)"
    Private Const SNGNAME_17_2 As String = "Wrecked Ship (Activated)"
    Private Const SNGNAME_18_1 As String = "Zebes Explodes"
    Private Const SNGNAME_19_1 As String = "Prologue"
    Private Const SNGNAME_20_1 As String = "Death"
    Private Const SNGNAME_21_1 As String = "Ending Theme"
    Private Const SNGNAME_22_1 As String = "The Last Metroid"
    Private Const SNGNAME_23_1 As String = "The Galaxy"
    ''' <summary>
    ''' Collection 24's song names are names from collections 14 and 11 with " (Alt.)" appended.
    ''' SNGNAME_24_1 and SNGNAME_24_2 extend SNGNAME_14_1 and SNGNAME_14_2, and SNGNAME_24_3 extends
    ''' SNGNAME_11_2. The suffix is part of the stored text; no lookup adds or strips it.
    ''' </summary>
    Private Const SNGNAME_24_1 As String = "Boss Confrontation 2 (Alt.)"
    Private Const SNGNAME_24_2 As String = "Tension (Alt.)"
    Private Const SNGNAME_24_3 As String = "No Music (Alt.)"
    Private Const SNGNAME_25_1 As String = "Crateria Surface (Alt.)"

    ''' <summary>
    ''' Some song names repeat a collection name; COLNAME_5 and SNGNAME_5_1 are both "Crateria
    ''' Surface". The two tables are separate dictionaries, so the same text never clashes.
    ''' </summary>
    Private RomAddressSongNamesDict As Dictionary(Of UInt32, String)
#End Region
#Region "Instrument Names"
    ''' <summary>
    ''' A trailing number marks several entries in one collection that share a base name, such as
    ''' "Synth Pad B 1" to "Synth Pad B 3". The same base names also recur across collections.
    ''' Instrument names are therefore not unique and cannot map back to one address.
    ''' </summary>
    Private Const INSNAME_1_1 As String = "Charge Shot"
    ''' <summary>
    ''' Take each collection 1 instrument name, strip its trailing number and drop repeats: the
    ''' result is exactly SNDNAME_1_1 to SNDNAME_1_26, in the same order. The 12 extra instrument
    ''' entries come from three sources. String Ensemble A, Tone B, Synth Bass A, Synth Pad A and
    ''' Crash Cymbal have two entries each, Synth Pad B has three, and Metroid Chirp A has six. That
    ''' gives 5 + 2 + 5 = 12 extra entries, and 26 + 12 = 38.
    ''' </summary>
    Private Const INSNAME_1_2 As String = "Grind"
    Private Const INSNAME_1_3 As String = "Charging"
    Private Const INSNAME_1_4 As String = "Samus Landing/Cursor Move"
    Private Const INSNAME_1_5 As String = "Shot"
    Private Const INSNAME_1_6 As String = "Spark Charge"
    Private Const INSNAME_1_7 As String = "X-ray/Save/Elevator"
    Private Const INSNAME_1_8 As String = "Jump Spin/Choose Save"
    Private Const INSNAME_1_9 As String = "Explosion A"
    Private Const INSNAME_1_10 As String = "Buzz"
    ''' <summary>
    ''' In collection 1 the numbered names start at 1, as in "String Ensemble A 1" and "String
    ''' Ensemble A 2". In most later collections the numbering starts at 2 and the bare name comes
    ''' last, e.g. INSNAME_4_9 "Tone D 2" to INSNAME_4_15 "Tone D". A suffix only separates entries
    ''' within one list; it identifies nothing across collections.
    ''' </summary>
    Private Const INSNAME_1_11 As String = "String Ensemble A 1"
    Private Const INSNAME_1_12 As String = "String Ensemble A 2"
    Private Const INSNAME_1_13 As String = "Tone A"
    Private Const INSNAME_1_14 As String = "Wood Block"
    Private Const INSNAME_1_15 As String = "Water Droplet"
    Private Const INSNAME_1_16 As String = "Water Flow A"
    Private Const INSNAME_1_17 As String = "Glass"
    Private Const INSNAME_1_18 As String = "Tone B 1"
    Private Const INSNAME_1_19 As String = "Tone B 2"
    Private Const INSNAME_1_20 As String = "Samus Damaged"
    Private Const INSNAME_1_21 As String = "Space Pirate Yell"
    Private Const INSNAME_1_22 As String = "Energy Alert"
    Private Const INSNAME_1_23 As String = "Grunt A"
    Private Const INSNAME_1_24 As String = "Synth Bass A 1"
    Private Const INSNAME_1_25 As String = "Synth Bass A 2"
    Private Const INSNAME_1_26 As String = "Synth Pad A 1"
    Private Const INSNAME_1_27 As String = "Synth Pad A 2"
    Private Const INSNAME_1_28 As String = "Crash Cymbal 1"
    Private Const INSNAME_1_29 As String = "Crash Cymbal 2"
    Private Const INSNAME_1_30 As String = "Synth Pad B 1"
    Private Const INSNAME_1_31 As String = "Synth Pad B 2"
    Private Const INSNAME_1_32 As String = "Synth Pad B 3"
    Private Const INSNAME_1_33 As String = "Metroid Chirp A 1"
    Private Const INSNAME_1_34 As String = "Metroid Chirp A 2"
    Private Const INSNAME_1_35 As String = "Metroid Chirp A 3"
    Private Const INSNAME_1_36 As String = "Metroid Chirp A 4"
    Private Const INSNAME_1_37 As String = "Metroid Chirp A 5"
    Private Const INSNAME_1_38 As String = "Metroid Chirp A 6"

    ''' <summary>
    ''' Collection 2 repeats the base-name sequence of INSNAME_1_24 to INSNAME_1_38: Synth Bass A,
    ''' Synth Pad A, Crash Cymbal, Synth Pad B and Metroid Chirp A. The suffixes differ, and there
    ''' is one Synth Bass A entry instead of two, so the list has 14 names instead of 15. The same
    ''' text, such as "Synth Pad B 1", is therefore stored under addresses in both collections.
    ''' </summary>
    Private Const INSNAME_2_1 As String = "Synth Bass A"
    Private Const INSNAME_2_2 As String = "Synth Pad A 1"
    Private Const INSNAME_2_3 As String = "Synth Pad A 2"
    ''' <summary>
    ''' Here the numbered entry comes before the bare one: "Crash Cymbal 2" at INSNAME_2_4, then
    ''' "Crash Cymbal" at INSNAME_2_5. The same happens for Metroid Chirp A, whose bare name,
    ''' INSNAME_2_14, is the last entry. The lookup returns whatever text is stored at the exact
    ''' address and never orders by suffix.
    ''' </summary>
    Private Const INSNAME_2_4 As String = "Crash Cymbal 2"
    Private Const INSNAME_2_5 As String = "Crash Cymbal"
    Private Const INSNAME_2_6 As String = "Synth Pad B 1"
    Private Const INSNAME_2_7 As String = "Synth Pad B 2"
    Private Const INSNAME_2_8 As String = "Synth Pad B 3"
    Private Const INSNAME_2_9 As String = "Metroid Chirp A 2"
    Private Const INSNAME_2_10 As String = "Metroid Chirp A 3"
    Private Const INSNAME_2_11 As String = "Metroid Chirp A 4"
    Private Const INSNAME_2_12 As String = "Metroid Chirp A 5"
    Private Const INSNAME_2_13 As String = "Metroid Chirp A 6"
    Private Const INSNAME_2_14 As String = "Metroid Chirp A"

    ''' <summary>
    ''' Collection 3 is the plainest case. It has four instruments and four samples whose texts
    ''' match one to one, the samples adding " [sound]". Its instrument addresses step by 6 and its
    ''' sample addresses by 4, with no wider gaps.
    ''' </summary>
    Private Const INSNAME_3_1 As String = "String Ensemble B"
    Private Const INSNAME_3_2 As String = "Choir A"
    Private Const INSNAME_3_3 As String = "Rain"
    Private Const INSNAME_3_4 As String = "Thunder"

    ''' <summary>
    ''' The 15 names collapse to seven base names in the order of SNDNAME_4_1 to SNDNAME_4_7:
    ''' Timpani A, Tone C, Synth String A, Choir A, Choir B, Water Flow B and Tone D. Tone D alone
    ''' accounts for seven entries, "Tone D 2" to "Tone D 7" and then "Tone D". The count is 1 + 1 +
    ''' 2 + 2 + 1 + 1 + 7 = 15.
    ''' </summary>
    Private Const INSNAME_4_1 As String = "Timpani A"
    Private Const INSNAME_4_2 As String = "Tone C"
    Private Const INSNAME_4_3 As String = "Synth String A 2"
    Private Const INSNAME_4_4 As String = "Synth String A"
    Private Const INSNAME_4_5 As String = "Choir A 1"
    Private Const INSNAME_4_6 As String = "Choir A 2"
    Private Const INSNAME_4_7 As String = "Choir B"
    Private Const INSNAME_4_8 As String = "Water Flow B"
    Private Const INSNAME_4_9 As String = "Tone D 2"
    Private Const INSNAME_4_10 As String = "Tone D 3"
    Private Const INSNAME_4_11 As String = "Tone D 4"
    Private Const INSNAME_4_12 As String = "Tone D 5"
    Private Const INSNAME_4_13 As String = "Tone D 6"
    Private Const INSNAME_4_14 As String = "Tone D 7"
    Private Const INSNAME_4_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 5 has 14 instrument names over four sample names. Brass A, Synth String A and
    ''' Timpani A appear once each. Eleven Tone D entries follow, "Tone D 2" to "Tone D 11" and then
    ''' bare "Tone D", so the total is 3 + 11 = 14.
    ''' </summary>
    Private Const INSNAME_5_1 As String = "Brass A"
    Private Const INSNAME_5_2 As String = "Synth String A"
    Private Const INSNAME_5_3 As String = "Timpani A"
    Private Const INSNAME_5_4 As String = "Tone D 2"
    Private Const INSNAME_5_5 As String = "Tone D 3"
    Private Const INSNAME_5_6 As String = "Tone D 4"
    Private Const INSNAME_5_7 As String = "Tone D 5"
    Private Const INSNAME_5_8 As String = "Tone D 6"
    Private Const INSNAME_5_9 As String = "Tone D 7"
    Private Const INSNAME_5_10 As String = "Tone D 8"
    Private Const INSNAME_5_11 As String = "Tone D 9"
    Private Const INSNAME_5_12 As String = "Tone D 10"
    Private Const INSNAME_5_13 As String = "Tone D 11"
    Private Const INSNAME_5_14 As String = "Tone D"

    ''' <summary>
    ''' Nothing sorts or parses these suffixes. In address order, INSNAME_6_9 to INSNAME_6_11 run
    ''' "Choir C 1", "Choir C 3", "Choir C 2", and GetKnownInstrumentName simply returns the text
    ''' stored for the exact address. Choir C and Choir D have three entries each, so the 14 names
    ''' reduce to the ten sample names SNDNAME_6_1 to SNDNAME_6_10.
    ''' </summary>
    Private Const INSNAME_6_1 As String = "Bongo A"
    Private Const INSNAME_6_2 As String = "Marimba"
    Private Const INSNAME_6_3 As String = "Snare"
    Private Const INSNAME_6_4 As String = "Short Strings"
    Private Const INSNAME_6_5 As String = "Timpani B"
    Private Const INSNAME_6_6 As String = "Etecoons"
    Private Const INSNAME_6_7 As String = "Synth Guitar"
    Private Const INSNAME_6_8 As String = "Hihat A"
    Private Const INSNAME_6_9 As String = "Choir C 1"
    Private Const INSNAME_6_10 As String = "Choir C 3"
    Private Const INSNAME_6_11 As String = "Choir C 2"
    Private Const INSNAME_6_12 As String = "Choir D 1"
    Private Const INSNAME_6_13 As String = "Choir D 2"
    Private Const INSNAME_6_14 As String = "Choir D 3"
    ''' <summary>
    ''' Collection 7 shows the same out-of-order suffixes with "Pan Flute 1", "Pan Flute 3", "Pan
    ''' Flute 2". Its 14 names reduce to seven base names with 1, 2, 3, 1, 2, 2 and 3 entries. In
    ''' order these are Timpani A, String Ensemble A, Pan Flute, Hihat A, Choir A, Piano A and
    ''' Clang, matching SNDNAME_7_1 to SNDNAME_7_7.
    ''' </summary>
    Private Const INSNAME_7_1 As String = "Timpani A"
    Private Const INSNAME_7_2 As String = "String Ensemble A"
    Private Const INSNAME_7_3 As String = "String Ensemble A 2"
    Private Const INSNAME_7_4 As String = "Pan Flute 1"
    Private Const INSNAME_7_5 As String = "Pan Flute 3"
    Private Const INSNAME_7_6 As String = "Pan Flute 2"
    Private Const INSNAME_7_7 As String = "Hihat A"
    Private Const INSNAME_7_8 As String = "Choir A"
    Private Const INSNAME_7_9 As String = "Choir A 2"
    Private Const INSNAME_7_10 As String = "Piano A"
    Private Const INSNAME_7_11 As String = "Piano A 2"
    Private Const INSNAME_7_12 As String = "Clang 2"
    Private Const INSNAME_7_13 As String = "Clang 3"
    Private Const INSNAME_7_14 As String = "Clang"

    ''' <summary>
    ''' Collection 8's 15 names reduce to six base names with 3, 3, 1, 4, 3 and 1 entries. They are
    ''' Choir A, String Ensemble A, Timpani A, Churning, Roar and Tone D, matching SNDNAME_8_1 to
    ''' SNDNAME_8_6 in order.
    ''' </summary>
    Private Const INSNAME_8_1 As String = "Choir A 1"
    Private Const INSNAME_8_2 As String = "Choir A 2"
    Private Const INSNAME_8_3 As String = "Choir A 3"
    Private Const INSNAME_8_4 As String = "String Ensemble A"
    Private Const INSNAME_8_5 As String = "String Ensemble A 2"
    Private Const INSNAME_8_6 As String = "String Ensemble A 3"
    Private Const INSNAME_8_7 As String = "Timpani A"
    Private Const INSNAME_8_8 As String = "Churning 2"
    Private Const INSNAME_8_9 As String = "Churning 3"
    Private Const INSNAME_8_10 As String = "Churning 4"
    Private Const INSNAME_8_11 As String = "Churning"
    Private Const INSNAME_8_12 As String = "Roar 2"
    Private Const INSNAME_8_13 As String = "Roar 3"
    Private Const INSNAME_8_14 As String = "Roar"
    Private Const INSNAME_8_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 9 again lists "Choir A 1", "Choir A 3", "Choir A 2" out of suffix order. Its 15
    ''' names give eight base names with 1, 1, 4, 3, 1, 1, 3 and 1 entries, matching SNDNAME_9_1 to
    ''' SNDNAME_9_8.
    ''' </summary>
    Private Const INSNAME_9_1 As String = "Bass Drum"
    Private Const INSNAME_9_2 As String = "Metal Drum"
    Private Const INSNAME_9_3 As String = "Brass B 1"
    Private Const INSNAME_9_4 As String = "Brass B 2"
    Private Const INSNAME_9_5 As String = "Brass B 3"
    Private Const INSNAME_9_6 As String = "Brass B 4"
    Private Const INSNAME_9_7 As String = "Choir A 1"
    Private Const INSNAME_9_8 As String = "Choir A 3"
    Private Const INSNAME_9_9 As String = "Choir A 2"
    Private Const INSNAME_9_10 As String = "Strings A"
    Private Const INSNAME_9_11 As String = "Churning"
    Private Const INSNAME_9_12 As String = "Roar 2"
    Private Const INSNAME_9_13 As String = "Roar 3"
    Private Const INSNAME_9_14 As String = "Roar"
    Private Const INSNAME_9_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 10's 15 names form eight groups, with 2, 1, 1, 1, 2, 1, 5 and 2 entries, in the
    ''' order of the eight sample entries. The fourth group is the single INSNAME_10_5, "Instrument
    ''' 2". It sits at the same position as the empty SNDNAME_10_4 in the sample list.
    ''' </summary>
    Private Const INSNAME_10_1 As String = "Synth Pad C 2"
    Private Const INSNAME_10_2 As String = "Synth Pad C"
    Private Const INSNAME_10_3 As String = "Bongo B"
    Private Const INSNAME_10_4 As String = "Xylophone"
    ''' <summary>
    ''' This known name has the same form as a generated one. Once a caller's instrument counter
    ''' reaches 2, an unknown instrument is also returned as "Instrument 2".
    ''' </summary>
    Private Const INSNAME_10_5 As String = "Instrument 2"
    Private Const INSNAME_10_6 As String = "Synth Bass B 1"
    Private Const INSNAME_10_7 As String = "Synth Bass B 2"
    Private Const INSNAME_10_8 As String = "Pan Flute"
    Private Const INSNAME_10_9 As String = "Metroid Chirp B 2"
    Private Const INSNAME_10_10 As String = "Metroid Chirp B 3"
    Private Const INSNAME_10_11 As String = "Metroid Chirp B 4"
    Private Const INSNAME_10_12 As String = "Metroid Chirp B 5"
    Private Const INSNAME_10_13 As String = "Metroid Chirp B"
    Private Const INSNAME_10_14 As String = "Tone D 2"
    Private Const INSNAME_10_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 11's 15 names reduce to eight base names with 1, 2, 1, 7, 1, 1, 1 and 1 entries,
    ''' in the order of SNDNAME_11_1 to SNDNAME_11_8. Metroid Chirp C runs from "Metroid Chirp C 2"
    ''' to "Metroid Chirp C 7" and ends with the bare name.
    ''' </summary>
    Private Const INSNAME_11_1 As String = "Churn A"
    Private Const INSNAME_11_2 As String = "Churn B 2"
    Private Const INSNAME_11_3 As String = "Churn B"
    Private Const INSNAME_11_4 As String = "Scary"
    Private Const INSNAME_11_5 As String = "Metroid Chirp C 2"
    Private Const INSNAME_11_6 As String = "Metroid Chirp C 3"
    Private Const INSNAME_11_7 As String = "Metroid Chirp C 4"
    Private Const INSNAME_11_8 As String = "Metroid Chirp C 5"
    Private Const INSNAME_11_9 As String = "Metroid Chirp C 6"
    Private Const INSNAME_11_10 As String = "Metroid Chirp C 7"
    Private Const INSNAME_11_11 As String = "Metroid Chirp C"
    Private Const INSNAME_11_12 As String = "MB Damage A"
    Private Const INSNAME_11_13 As String = "Metroid Chirp B"
    Private Const INSNAME_11_14 As String = "Breaking Glass"
    Private Const INSNAME_11_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 12 opens with "Evil Brass", the same text as INSNAME_14_1 and INSNAME_24_1. Its
    ''' 14 names reduce to six base names with 1, 1, 1, 9, 1 and 1 entries. Metroid Chirp B alone
    ''' covers INSNAME_12_4 to INSNAME_12_12.
    ''' </summary>
    Private Const INSNAME_12_1 As String = "Evil Brass"
    Private Const INSNAME_12_2 As String = "Brass Section"
    Private Const INSNAME_12_3 As String = "Timpani A"
    Private Const INSNAME_12_4 As String = "Metroid Chirp B 2"
    Private Const INSNAME_12_5 As String = "Metroid Chirp B 3"
    Private Const INSNAME_12_6 As String = "Metroid Chirp B 4"
    Private Const INSNAME_12_7 As String = "Metroid Chirp B 5"
    Private Const INSNAME_12_8 As String = "Metroid Chirp B 6"
    Private Const INSNAME_12_9 As String = "Metroid Chirp B 7"
    Private Const INSNAME_12_10 As String = "Metroid Chirp B 8"
    Private Const INSNAME_12_11 As String = "Metroid Chirp B 9"
    Private Const INSNAME_12_12 As String = "Metroid Chirp B"
    Private Const INSNAME_12_13 As String = "MB Damage B"
    Private Const INSNAME_12_14 As String = "MB Damage C"

    ''' <summary>
    ''' Collection 13's 14 names give eight base names with 1, 1, 2, 1, 1, 1, 6 and 1 entries, in
    ''' the same order as SNDNAME_13_1 to SNDNAME_13_8.
    ''' </summary>
    Private Const INSNAME_13_1 As String = "Hihat B"
    Private Const INSNAME_13_2 As String = "Synth Bass B"
    Private Const INSNAME_13_3 As String = "Synth Pad D 1"
    Private Const INSNAME_13_4 As String = "Synth Pad D 2"
    Private Const INSNAME_13_5 As String = "Brass C"
    Private Const INSNAME_13_6 As String = "Synth Brass"
    Private Const INSNAME_13_7 As String = "Alarm"
    Private Const INSNAME_13_8 As String = "Metroid Chirp C 2"
    Private Const INSNAME_13_9 As String = "Metroid Chirp C 3"
    Private Const INSNAME_13_10 As String = "Metroid Chirp C 4"
    Private Const INSNAME_13_11 As String = "Metroid Chirp C 5"
    Private Const INSNAME_13_12 As String = "Metroid Chirp C 6"
    Private Const INSNAME_13_13 As String = "Metroid Chirp C"
    Private Const INSNAME_13_14 As String = "Boss Damage A"

    ''' <summary>
    ''' Collection 14's 15 names give six base names with 1, 1, 1, 2, 9 and 1 entries. The nine are
    ''' "Boss Damage B 2" to "Boss Damage B 9" plus the bare name, INSNAME_14_6 to INSNAME_14_14.
    ''' </summary>
    Private Const INSNAME_14_1 As String = "Evil Brass"
    Private Const INSNAME_14_2 As String = "Stab"
    Private Const INSNAME_14_3 As String = "String Ensemble B"
    Private Const INSNAME_14_4 As String = "Synth Bass B 1"
    Private Const INSNAME_14_5 As String = "Synth Bass B 2"
    Private Const INSNAME_14_6 As String = "Boss Damage B 2"
    Private Const INSNAME_14_7 As String = "Boss Damage B 3"
    Private Const INSNAME_14_8 As String = "Boss Damage B 4"
    Private Const INSNAME_14_9 As String = "Boss Damage B 5"
    Private Const INSNAME_14_10 As String = "Boss Damage B 6"
    Private Const INSNAME_14_11 As String = "Boss Damage B 7"
    Private Const INSNAME_14_12 As String = "Boss Damage B 8"
    Private Const INSNAME_14_13 As String = "Boss Damage B 9"
    Private Const INSNAME_14_14 As String = "Boss Damage B"
    Private Const INSNAME_14_15 As String = "Trill"

    ''' <summary>
    ''' Collection 15's 15 names give six base names with 1, 1, 1, 10, 1 and 1 entries. Weird FX
    ''' runs from "Weird FX 2" to "Weird FX 10" and closes with the bare name.
    ''' </summary>
    Private Const INSNAME_15_1 As String = "Piano B"
    Private Const INSNAME_15_2 As String = "Bongo C"
    Private Const INSNAME_15_3 As String = "Synth String B"
    Private Const INSNAME_15_4 As String = "Weird FX 2"
    Private Const INSNAME_15_5 As String = "Weird FX 3"
    Private Const INSNAME_15_6 As String = "Weird FX 4"
    Private Const INSNAME_15_7 As String = "Weird FX 5"
    Private Const INSNAME_15_8 As String = "Weird FX 6"
    Private Const INSNAME_15_9 As String = "Weird FX 7"
    Private Const INSNAME_15_10 As String = "Weird FX 8"
    Private Const INSNAME_15_11 As String = "Weird FX 9"
    Private Const INSNAME_15_12 As String = "Weird FX 10"
    Private Const INSNAME_15_13 As String = "Weird FX"
    Private Const INSNAME_15_14 As String = "Deep Vocals"
    Private Const INSNAME_15_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 16 has the longest single run. After Ambience and Space Ship come thirteen Tone D
    ''' entries, "Tone D 2" to "Tone D 13" and then "Tone D". That makes 15 names over three sample
    ''' names.
    ''' </summary>
    Private Const INSNAME_16_1 As String = "Ambience"
    Private Const INSNAME_16_2 As String = "Space Ship"
    Private Const INSNAME_16_3 As String = "Tone D 2"
    Private Const INSNAME_16_4 As String = "Tone D 3"
    Private Const INSNAME_16_5 As String = "Tone D 4"
    Private Const INSNAME_16_6 As String = "Tone D 5"
    Private Const INSNAME_16_7 As String = "Tone D 6"
    Private Const INSNAME_16_8 As String = "Tone D 7"
    Private Const INSNAME_16_9 As String = "Tone D 8"
    Private Const INSNAME_16_10 As String = "Tone D 9"
    Private Const INSNAME_16_11 As String = "Tone D 10"
    Private Const INSNAME_16_12 As String = "Tone D 11"
    Private Const INSNAME_16_13 As String = "Tone D 12"
    Private Const INSNAME_16_14 As String = "Tone D 13"
    Private Const INSNAME_16_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 17 has five single-entry names followed by ten Tone D entries, "Tone D 2" to
    ''' "Tone D 10" and bare "Tone D". That gives 15 names over six sample names.
    ''' </summary>
    Private Const INSNAME_17_1 As String = "Synth Pad B"
    Private Const INSNAME_17_2 As String = "Sweep A"
    Private Const INSNAME_17_3 As String = "Timpani A"
    Private Const INSNAME_17_4 As String = "Sweep B"
    Private Const INSNAME_17_5 As String = "Sweep C"
    Private Const INSNAME_17_6 As String = "Tone D 2"
    Private Const INSNAME_17_7 As String = "Tone D 3"
    Private Const INSNAME_17_8 As String = "Tone D 4"
    Private Const INSNAME_17_9 As String = "Tone D 5"
    Private Const INSNAME_17_10 As String = "Tone D 6"
    Private Const INSNAME_17_11 As String = "Tone D 7"
    Private Const INSNAME_17_12 As String = "Tone D 8"
    Private Const INSNAME_17_13 As String = "Tone D 9"
    Private Const INSNAME_17_14 As String = "Tone D 10"
    Private Const INSNAME_17_15 As String = "Tone D"

    ''' <summary>
    ''' Collection 18 repeats collection 16's pattern: two single names, then thirteen Tone D
    ''' entries, for 15 names over three samples.
    ''' </summary>
    Private Const INSNAME_18_1 As String = "Sweep D"
    Private Const INSNAME_18_2 As String = "Explosion B"
    Private Const INSNAME_18_3 As String = "Tone D 2"
    Private Const INSNAME_18_4 As String = "Tone D 3"
    Private Const INSNAME_18_5 As String = "Tone D 4"
    Private Const INSNAME_18_6 As String = "Tone D 5"
    Private Const INSNAME_18_7 As String = "Tone D 6"
    Private Const INSNAME_18_8 As String = "Tone D 7"
    Private Const INSNAME_18_9 As String = "Tone D 8"
    Private Const INSNAME_18_10 As String = "Tone D 9"
    Private Const INSNAME_18_11 As String = "Tone D 10"
    Private Const INSNAME_18_12 As String = "Tone D 11"
    Private Const INSNAME_18_13 As String = "Tone D 12"
    Private Const INSNAME_18_14 As String = "Tone D 13"
    Private Const INSNAME_18_15 As String = "Tone D"

    ''' <summary>
    ''' Counting the two "Instrument" names together, collection 19's 14 names form groups of 2, 2,
    ''' 4, 2, 1, 2 and 1. That pair occupies the position of the empty SNDNAME_19_4 in the sample
    ''' list, as INSNAME_10_5 does for SNDNAME_10_4. Here the numbering of Strings B starts at 1.
    ''' </summary>
    Private Const INSNAME_19_1 As String = "Strings B 1"
    Private Const INSNAME_19_2 As String = "Strings B 2"
    Private Const INSNAME_19_3 As String = "Brass C 2"
    Private Const INSNAME_19_4 As String = "Brass C"
    Private Const INSNAME_19_5 As String = "Timpani A 2"
    Private Const INSNAME_19_6 As String = "Timpani A 3"
    Private Const INSNAME_19_7 As String = "Timpani A 4"
    Private Const INSNAME_19_8 As String = "Timpani A"
    ''' <summary>
    ''' As with INSNAME_10_5, "Instrument 5" and "Instrument 6" read like generated names and can
    ''' coincide with counter-based names for unknown instruments.
    ''' </summary>
    Private Const INSNAME_19_9 As String = "Instrument 5"
    Private Const INSNAME_19_10 As String = "Instrument 6"
    Private Const INSNAME_19_11 As String = "Hihat B"
    Private Const INSNAME_19_12 As String = "Synth Pad E 2"
    Private Const INSNAME_19_13 As String = "Synth Pad E"
    Private Const INSNAME_19_14 As String = "Metroid Chirp A"

    ''' <summary>
    ''' Collection 20's numbering starts at "Grunt B 2"; there is no "Grunt B 1". Twelve Grunt B
    ''' entries end with the bare name at INSNAME_20_12. Whistle, Clanking and Plucking follow,
    ''' making 15 names over four sample names.
    ''' </summary>
    Private Const INSNAME_20_1 As String = "Grunt B 2"
    Private Const INSNAME_20_2 As String = "Grunt B 3"
    Private Const INSNAME_20_3 As String = "Grunt B 4"
    Private Const INSNAME_20_4 As String = "Grunt B 5"
    Private Const INSNAME_20_5 As String = "Grunt B 6"
    Private Const INSNAME_20_6 As String = "Grunt B 7"
    Private Const INSNAME_20_7 As String = "Grunt B 8"
    Private Const INSNAME_20_8 As String = "Grunt B 9"
    Private Const INSNAME_20_9 As String = "Grunt B 10"
    Private Const INSNAME_20_10 As String = "Grunt B 11"
    Private Const INSNAME_20_11 As String = "Grunt B 12"
    Private Const INSNAME_20_12 As String = "Grunt B"
    Private Const INSNAME_20_13 As String = "Whistle"
    Private Const INSNAME_20_14 As String = "Clanking"
    Private Const INSNAME_20_15 As String = "Plucking"

    ''' <summary>
    ''' Collection 21 puts "Strings B 2" before the bare "Strings B". Its ten names form groups of
    ''' 2, 1, 1, 1, 2, 1, 1 and 1, matching SNDNAME_21_1 to SNDNAME_21_8.
    ''' </summary>
    Private Const INSNAME_21_1 As String = "Strings B 2"
    Private Const INSNAME_21_2 As String = "Strings B"
    Private Const INSNAME_21_3 As String = "Pan Flute"
    Private Const INSNAME_21_4 As String = "Brass C"
    Private Const INSNAME_21_5 As String = "Xylophone"
    Private Const INSNAME_21_6 As String = "Timpani C 2"
    Private Const INSNAME_21_7 As String = "Timpani C"
    Private Const INSNAME_21_8 As String = "Synth Pad E"
    Private Const INSNAME_21_9 As String = "Synth Bass B"
    Private Const INSNAME_21_10 As String = "Hihat C"
    ''' <summary>
    ''' Collections 22 and 23 each have two instrument names and two sample names. Only the first
    ''' instrument of each carries a " 1" suffix, while its sample name, SNDNAME_22_1 or
    ''' SNDNAME_23_1, has none. An instrument text therefore does not always become its sample text
    ''' by simply appending " [sound]".
    ''' </summary>
    Private Const INSNAME_22_1 As String = "The Last Metroid 1"
    Private Const INSNAME_22_2 As String = "Is In Captivity"
    Private Const INSNAME_23_1 As String = "The Galaxy 1"
    Private Const INSNAME_23_2 As String = "Is At Peace"

    ''' <summary>
    ''' Collection 24's 13 names give six base names with 1, 1, 1, 2, 6 and 2 entries. Its Metroid
    ''' Chirp A and B texts also occur in several other collections.
    ''' </summary>
    Private Const INSNAME_24_1 As String = "Evil Brass"
    Private Const INSNAME_24_2 As String = "Stab"
    Private Const INSNAME_24_3 As String = "String Ensemble B"
    Private Const INSNAME_24_4 As String = "Synth Bass B 1"
    Private Const INSNAME_24_5 As String = "Synth Bass B 2"
    Private Const INSNAME_24_6 As String = "Metroid Chirp A 2"
    Private Const INSNAME_24_7 As String = "Metroid Chirp A 3"
    Private Const INSNAME_24_8 As String = "Metroid Chirp A 4"
    Private Const INSNAME_24_9 As String = "Metroid Chirp A 5"
    Private Const INSNAME_24_10 As String = "Metroid Chirp A 6"
    Private Const INSNAME_24_11 As String = "Metroid Chirp A"
    Private Const INSNAME_24_12 As String = "Metroid Chirp B 2"
    Private Const INSNAME_24_13 As String = "Metroid Chirp B"

    ''' <summary>
    ''' Collection 25's 14 names give five base names with 1, 1, 1, 10 and 1 entries. MB Damage B
    ''' runs from suffix 2 to 10 and then the bare name, and "MB Damage C" also appears as
    ''' INSNAME_12_14.
    ''' </summary>
    Private Const INSNAME_25_1 As String = "Brass A"
    Private Const INSNAME_25_2 As String = "Synth String A"
    Private Const INSNAME_25_3 As String = "Timpani A"
    Private Const INSNAME_25_4 As String = "MB Damage B 2"
    Private Const INSNAME_25_5 As String = "MB Damage B 3"
    Private Const INSNAME_25_6 As String = "MB Damage B 4"
    Private Const INSNAME_25_7 As String = "MB Damage B 5"
    Private Const INSNAME_25_8 As String = "MB Damage B 6"
    Private Const INSNAME_25_9 As String = "MB Damage B 7"
    Private Const INSNAME_25_10 As String = "MB Damage B 8"
    Private Const INSNAME_25_11 As String = "MB Damage B 9"
    Private Const INSNAME_25_12 As String = "MB Damage B 10"
    Private Const INSNAME_25_13 As String = "MB Damage B"
    Private Const INSNAME_25_14 As String = "MB Damage C"

    ''' <summary>
    ''' This is the largest table. Within each collection its addresses step by exactly 6.
    ''' </summary>
    Private RomAddressInstrumentNamesDict As Dictionary(Of UInt32, String)
#End Region
#Region "Sample Names"
    ''' <summary>
    ''' Every sample name ends in " [sound]", which no instrument name contains. A sample and an
    ''' instrument with the same base name, such as INSNAME_1_1 and SNDNAME_1_1, still give
    ''' different strings. Sample lists are shorter than instrument lists: collection 1 has 26
    ''' samples and 38 instruments.
    ''' </summary>
    Private Const SNDNAME_1_1 As String = "Charge Shot [sound]"
    ''' <summary>
    ''' The " [sound]" suffix is part of each constant; GetKnownSampleName adds nothing, so a caller
    ''' receives exactly the text written here. Sample names carry no trailing number. Each one is a
    ''' base name shared by one or more INSNAME entries in the same collection.
    ''' </summary>
    Private Const SNDNAME_1_2 As String = "Grind [sound]"
    Private Const SNDNAME_1_3 As String = "Charging [sound]"
    Private Const SNDNAME_1_4 As String = "Samus Landing/Cursor Move [sound]"
    Private Const SNDNAME_1_5 As String = "Shot [sound]"
    Private Const SNDNAME_1_6 As String = "Spark Charge [sound]"
    Private Const SNDNAME_1_7 As String = "X-ray/Save/Elevator [sound]"
    Private Const SNDNAME_1_8 As String = "Jump Spin/Choose Save [sound]"
    Private Const SNDNAME_1_9 As String = "Explosion A [sound]"
    Private Const SNDNAME_1_10 As String = "Buzz [sound]"
    ''' <summary>
    ''' This single sample text corresponds to two instrument texts, "String Ensemble A 1" and
    ''' "String Ensemble A 2". The trailing number that separates instruments is absent from the
    ''' sample name.
    ''' </summary>
    Private Const SNDNAME_1_11 As String = "String Ensemble A [sound]"
    Private Const SNDNAME_1_12 As String = "Tone A [sound]"
    Private Const SNDNAME_1_13 As String = "Wood Block [sound]"
    Private Const SNDNAME_1_14 As String = "Water Droplet [sound]"
    Private Const SNDNAME_1_15 As String = "Water Flow A [sound]"
    Private Const SNDNAME_1_16 As String = "Glass [sound]"
    Private Const SNDNAME_1_17 As String = "Tone B [sound]"
    Private Const SNDNAME_1_18 As String = "Samus Damaged [sound]"
    Private Const SNDNAME_1_19 As String = "Space Pirate Yell [sound]"
    Private Const SNDNAME_1_20 As String = "Energy Alert [sound]"
    Private Const SNDNAME_1_21 As String = "Grunt A [sound]"
    Private Const SNDNAME_1_22 As String = "Synth Bass A [sound]"
    Private Const SNDNAME_1_23 As String = "Synth Pad A [sound]"
    Private Const SNDNAME_1_24 As String = "Crash Cymbal [sound]"
    Private Const SNDNAME_1_25 As String = "Synth Pad B [sound]"
    Private Const SNDNAME_1_26 As String = "Metroid Chirp A [sound]"

    ''' <summary>
    ''' Collection 2's five sample names are character for character the same as SNDNAME_1_22 to
    ''' SNDNAME_1_26. Sample names are therefore not unique across the table. Grouping samples by
    ''' name rather than by address would merge entries from both collections.
    ''' </summary>
    Private Const SNDNAME_2_1 As String = "Synth Bass A [sound]"
    Private Const SNDNAME_2_2 As String = "Synth Pad A [sound]"
    Private Const SNDNAME_2_3 As String = "Crash Cymbal [sound]"
    Private Const SNDNAME_2_4 As String = "Synth Pad B [sound]"
    Private Const SNDNAME_2_5 As String = "Metroid Chirp A [sound]"

    Private Const SNDNAME_3_1 As String = "String Ensemble B [sound]"
    Private Const SNDNAME_3_2 As String = "Choir A [sound]"
    Private Const SNDNAME_3_3 As String = "Rain [sound]"
    Private Const SNDNAME_3_4 As String = "Thunder [sound]"

    Private Const SNDNAME_4_1 As String = "Timpani A [sound]"
    Private Const SNDNAME_4_2 As String = "Tone C [sound]"
    Private Const SNDNAME_4_3 As String = "Synth String A [sound]"
    Private Const SNDNAME_4_4 As String = "Choir A [sound]"
    Private Const SNDNAME_4_5 As String = "Choir B [sound]"
    Private Const SNDNAME_4_6 As String = "Water Flow B [sound]"
    Private Const SNDNAME_4_7 As String = "Tone D [sound]"

    Private Const SNDNAME_5_1 As String = "Brass A [sound]"
    Private Const SNDNAME_5_2 As String = "Synth String A [sound]"
    Private Const SNDNAME_5_3 As String = "Timpani A [sound]"
    Private Const SNDNAME_5_4 As String = "Tone D [sound]"

    Private Const SNDNAME_6_1 As String = "Bongo A [sound]"
    Private Const SNDNAME_6_2 As String = "Marimba [sound]"
    Private Const SNDNAME_6_3 As String = "Snare [sound]"
    Private Const SNDNAME_6_4 As String = "Short Strings [sound]"
    Private Const SNDNAME_6_5 As String = "Timpani B [sound]"
    Private Const SNDNAME_6_6 As String = "Etecoons [sound]"
    Private Const SNDNAME_6_7 As String = "Synth Guitar [sound]"
    Private Const SNDNAME_6_8 As String = "Hihat A [sound]"
    Private Const SNDNAME_6_9 As String = "Choir C [sound]"
    Private Const SNDNAME_6_10 As String = "Choir D [sound]"

    Private Const SNDNAME_7_1 As String = "Timpani A [sound]"
    Private Const SNDNAME_7_2 As String = "String Ensemble A [sound]"
    Private Const SNDNAME_7_3 As String = "Pan Flute [sound]"
    Private Const SNDNAME_7_4 As String = "Hihat A [sound]"
    Private Const SNDNAME_7_5 As String = "Choir A [sound]"
    Private Const SNDNAME_7_6 As String = "Piano A [sound]"
    Private Const SNDNAME_7_7 As String = "Clang [sound]"

    Private Const SNDNAME_8_1 As String = "Choir A [sound]"
    Private Const SNDNAME_8_2 As String = "String Ensemble A [sound]"
    Private Const SNDNAME_8_3 As String = "Timpani A [sound]"
    Private Const SNDNAME_8_4 As String = "Churning [sound]"
    Private Const SNDNAME_8_5 As String = "Roar [sound]"
    Private Const SNDNAME_8_6 As String = "Tone D [sound]"

    Private Const SNDNAME_9_1 As String = "Bass Drum [sound]"
    Private Const SNDNAME_9_2 As String = "Metal Drum [sound]"
    Private Const SNDNAME_9_3 As String = "Brass B [sound]"
    Private Const SNDNAME_9_4 As String = "Choir A [sound]"
    Private Const SNDNAME_9_5 As String = "Strings A [sound]"
    Private Const SNDNAME_9_6 As String = "Churning [sound]"
    Private Const SNDNAME_9_7 As String = "Roar [sound]"
    Private Const SNDNAME_9_8 As String = "Tone D [sound]"

    Private Const SNDNAME_10_1 As String = "Synth Pad C [sound]"
    Private Const SNDNAME_10_2 As String = "Bongo B [sound]"
    Private Const SNDNAME_10_3 As String = "Xylophone [sound]"
    ''' <summary>
    ''' GetKnownSampleName treats this empty name as unknown. Its address, &amp;HD5C858, gets a
    ''' generic "Sample N" and uses up a counter value.
    ''' </summary>
    Private Const SNDNAME_10_4 As String = ""
    ''' <summary>
    ''' SNDNAME_10_5 keeps its place in the numbering after the empty entry. A lookup of its
    ''' address, &amp;HD5C85C, returns "Synth Bass B [sound]" and leaves the counter as it was.
    ''' </summary>
    Private Const SNDNAME_10_5 As String = "Synth Bass B [sound]"
    Private Const SNDNAME_10_6 As String = "Pan Flute [sound]"
    Private Const SNDNAME_10_7 As String = "Metroid Chirp B [sound]"
    Private Const SNDNAME_10_8 As String = "Tone D [sound]"

    Private Const SNDNAME_11_1 As String = "Churn A [sound]"
    Private Const SNDNAME_11_2 As String = "Churn B [sound]"
    Private Const SNDNAME_11_3 As String = "Scary [sound]"
    Private Const SNDNAME_11_4 As String = "Metroid Chirp C [sound]"
    Private Const SNDNAME_11_5 As String = "MB Damage A [sound]"
    Private Const SNDNAME_11_6 As String = "Metroid Chirp B [sound]"
    Private Const SNDNAME_11_7 As String = "Breaking Glass [sound]"
    Private Const SNDNAME_11_8 As String = "Tone D [sound]"

    Private Const SNDNAME_12_1 As String = "Evil Brass [sound]"
    Private Const SNDNAME_12_2 As String = "Brass Section [sound]"
    Private Const SNDNAME_12_3 As String = "Timpani A [sound]"
    Private Const SNDNAME_12_4 As String = "Metroid Chirp B [sound]"
    Private Const SNDNAME_12_5 As String = "MB Damage B [sound]"
    Private Const SNDNAME_12_6 As String = "MB Damage C [sound]"

    Private Const SNDNAME_13_1 As String = "Hihat B [sound]"
    Private Const SNDNAME_13_2 As String = "Synth Bass B [sound]"
    Private Const SNDNAME_13_3 As String = "Synth Pad D [sound]"
    Private Const SNDNAME_13_4 As String = "Brass C [sound]"
    Private Const SNDNAME_13_5 As String = "Synth Brass [sound]"
    Private Const SNDNAME_13_6 As String = "Alarm [sound]"
    Private Const SNDNAME_13_7 As String = "Metroid Chirp C [sound]"
    Private Const SNDNAME_13_8 As String = "Boss Damage A [sound]"

    Private Const SNDNAME_14_1 As String = "Evil Brass [sound]"
    Private Const SNDNAME_14_2 As String = "Stab [sound]"
    Private Const SNDNAME_14_3 As String = "String Ensemble B [sound]"
    Private Const SNDNAME_14_4 As String = "Synth Bass B [sound]"
    Private Const SNDNAME_14_5 As String = "Boss Damage B [sound]"
    Private Const SNDNAME_14_6 As String = "Trill [sound]"

    Private Const SNDNAME_15_1 As String = "Piano B [sound]"
    Private Const SNDNAME_15_2 As String = "Bongo C [sound]"
    Private Const SNDNAME_15_3 As String = "Synth String B [sound]"
    Private Const SNDNAME_15_4 As String = "Weird FX [sound]"
    Private Const SNDNAME_15_5 As String = "Deep Vocals [sound]"
    Private Const SNDNAME_15_6 As String = "Tone D [sound]"

    Private Const SNDNAME_16_1 As String = "Ambience [sound]"
    Private Const SNDNAME_16_2 As String = "Space Ship [sound]"
    Private Const SNDNAME_16_3 As String = "Tone D [sound]"

    Private Const SNDNAME_17_1 As String = "Synth Pad B [sound]"
    Private Const SNDNAME_17_2 As String = "Sweep A [sound]"
    Private Const SNDNAME_17_3 As String = "Timpani A [sound]"
    Private Const SNDNAME_17_4 As String = "Sweep B [sound]"
    Private Const SNDNAME_17_5 As String = "Sweep C [sound]"
    Private Const SNDNAME_17_6 As String = "Tone D [sound]"

    Private Const SNDNAME_18_1 As String = "Sweep D [sound]"
    Private Const SNDNAME_18_2 As String = "Explosion B [sound]"
    Private Const SNDNAME_18_3 As String = "Tone D [sound]"

    Private Const SNDNAME_19_1 As String = "Strings B [sound]"
    Private Const SNDNAME_19_2 As String = "Brass C [sound]"
    Private Const SNDNAME_19_3 As String = "Timpani A [sound]"
    ''' <summary>
    ''' Like SNDNAME_10_4, this empty name makes address &amp;HDAD65F come back as a generic
    ''' numbered sample.
    ''' </summary>
    Private Const SNDNAME_19_4 As String = ""
    Private Const SNDNAME_19_5 As String = "Hihat B [sound]"
    Private Const SNDNAME_19_6 As String = "Synth Pad E [sound]"
    Private Const SNDNAME_19_7 As String = "Metroid Chirp A [sound]"

    Private Const SNDNAME_20_1 As String = "Grunt B [sound]"
    Private Const SNDNAME_20_2 As String = "Whistle [sound]"
    Private Const SNDNAME_20_3 As String = "Clanking [sound]"
    Private Const SNDNAME_20_4 As String = "Plucking [sound]"

    Private Const SNDNAME_21_1 As String = "Strings B [sound]"
    Private Const SNDNAME_21_2 As String = "Pan Flute [sound]"
    Private Const SNDNAME_21_3 As String = "Brass C [sound]"
    Private Const SNDNAME_21_4 As String = "Xylophone [sound]"
    Private Const SNDNAME_21_5 As String = "Timpani C [sound]"
    Private Const SNDNAME_21_6 As String = "Synth Pad E [sound]"
    Private Const SNDNAME_21_7 As String = "Synth Bass B [sound]"
    Private Const SNDNAME_21_8 As String = "Hihat C [sound]"

    Private Const SNDNAME_22_1 As String = "The Last Metroid [sound]"
    Private Const SNDNAME_22_2 As String = "Is In Captivity [sound]"

    Private Const SNDNAME_23_1 As String = "The Galaxy [sound]"
    Private Const SNDNAME_23_2 As String = "Is At Peace [sound]"

    Private Const SNDNAME_24_1 As String = "Evil Brass [sound]"
    Private Const SNDNAME_24_2 As String = "Stab [sound]"
    Private Const SNDNAME_24_3 As String = "String Ensemble B [sound]"
    Private Const SNDNAME_24_4 As String = "Synth Bass B [sound]"
    Private Const SNDNAME_24_5 As String = "Metroid Chirp A [sound]"
    Private Const SNDNAME_24_6 As String = "Metroid Chirp B [sound]"

    Private Const SNDNAME_25_1 As String = "Brass A [sound]"
    Private Const SNDNAME_25_2 As String = "Synth String A [sound]"
    Private Const SNDNAME_25_3 As String = "Timpani A [sound]"
    Private Const SNDNAME_25_4 As String = "MB Damage B [sound]"
    Private Const SNDNAME_25_5 As String = "MB Damage C [sound]"

    ''' <summary>
    ''' Sample addresses are not evenly spaced; gaps of 4, 8, 12 and much more occur. Each address
    ''' has to be listed and cannot be derived from the first one in its collection.
    ''' </summary>
    Private RomAddressSampleNamesDict As Dictionary(Of UInt32, String)
#End Region

    ''' <summary>
    ''' Sub New creates this table empty and nothing in the module adds to it, so GetKnownSheetName
    ''' always returns a generic "Sheet N".
    ''' </summary>
    Private RomAddressSheetNamesDict As Dictionary(Of UInt32, String)

    ''' <summary>
    ''' Returns a known Collection name based on the specified ROM address. 
    ''' </summary>
    ''' <param name="RomAddress">The ROM address to search the name for.</param>
    ''' <param name="UnknownCounter">Specifies what number of collection with an unknown name the given ROM address is. 
    ''' The value of this parameter will be incremented if hte function returns a generic name.</param>
    ''' <param name="IncrementCounter">When set to <c>True</c>, the value of <paramref name="UnknownCounter" /> will be incremented.</param>
    Public Function GetKnownCollectionName(RomAddress As UInt32, ByRef UnknownCounter As Integer, Optional IncrementCounter As Boolean = True) As String
        ' Unknown collection; return generic name and increment counter
        If Not RomAddressCollectionNamesDict.ContainsKey(RomAddress) _
                OrElse String.IsNullOrEmpty(RomAddressCollectionNamesDict(RomAddress)) Then
            ' This branch runs when the address is absent or its name is Nothing or empty. OrElse
            ' keeps the indexer from running on an absent key, where it would throw
            ' KeyNotFoundException. The name is built before any increment, so it carries the
            ' number passed in: a counter of 3 gives "Collection 3" and leaves 4 behind.
            Dim Result = "Collection " & UnknownCounter.ToString()
            ' With IncrementCounter False the counter stays put. A name can be previewed without
            ' using up its number, but two unknown collections looked up that way get the same
            ' name. Under VB's default overflow checking, a counter at Integer.MaxValue throws
            ' OverflowException here.
            If IncrementCounter Then UnknownCounter += 1
            ' The module keeps no count of its own. Numbering depends entirely on the counter the
            ' caller passes in, including its starting value, and restarts whenever the caller
            ' starts a fresh counter.
            Return Result
        End If

        ' Known collection; return collection name from Dictionary
        Return RomAddressCollectionNamesDict(RomAddress)
    End Function

    ''' <summary>
    ''' Returns a known Sample name based on the specified ROM address. 
    ''' </summary>
    ''' <param name="RomAddress">The ROM address to search the name for.</param>
    ''' <param name="UnknownCounter">Specifies what number of sample with an unknown name the given ROM address is. 
    ''' The value of this parameter will be incremented if hte function returns a generic name.</param>
    ''' <param name="IncrementCounter">When set to <c>True</c>, the value of <paramref name="UnknownCounter" /> will be incremented.</param>
    Public Function GetKnownSampleName(RomAddress As UInt32, ByRef UnknownCounter As Integer, Optional IncrementCounter As Boolean = True) As String
        ' Unknown sample; return generic name and increment counter
        If Not RomAddressSampleNamesDict.ContainsKey(RomAddress) _
                OrElse String.IsNullOrEmpty(RomAddressSampleNamesDict(RomAddress)) Then
            ' SNDNAME_10_4 and SNDNAME_19_4 are registered with empty names, so their addresses
            ' also take this branch. Each one uses up a number when IncrementCounter is True.
            Dim Result = "Sample " & UnknownCounter.ToString()
            ' A counter of 0 gives "Sample 0" and becomes 1. Known samples never reach this line,
            ' so the number counts unknown samples only.
            If IncrementCounter Then UnknownCounter += 1
            ' The generic name is returned without being stored in the table. Looking up the same
            ' unknown address twice with IncrementCounter True therefore gives two different
            ' names, for example "Sample 4" and then "Sample 5". A caller that wants one stable
            ' name per address has to keep the first result itself.
            Return Result
        End If

        ' Known sample; return sample name from Dictionary
        Return RomAddressSampleNamesDict(RomAddress)
    End Function

    ''' <summary>
    ''' Returns a known Instrument name based on the specified ROM address. 
    ''' </summary>
    ''' <param name="RomAddress">The ROM address to search the name for.</param>
    ''' <param name="UnknownCounter">Specifies what number of instruments with an unknown name the given ROM address is. 
    ''' The value of this parameter will be incremented if hte function returns a generic name.</param>
    ''' <param name="IncrementCounter">When set to <c>True</c>, the value of <paramref name="UnknownCounter" /> will be incremented.</param>
    Public Function GetKnownInstrumentName(RomAddress As UInt32, ByRef UnknownCounter As Integer, Optional IncrementCounter As Boolean = True) As String
        ' Unknown instrument; return generic name and increment counter
        If Not RomAddressInstrumentNamesDict.ContainsKey(RomAddress) _
                OrElse String.IsNullOrEmpty(RomAddressInstrumentNamesDict(RomAddress)) Then
            ' Instrument addresses step by 6 within a collection. An address between two listed
            ' ones, such as &HCF8005, is not found and gets a number here.
            Dim Result = "Instrument " & UnknownCounter.ToString()
            ' Only unknown instruments advance the counter. A generated "Instrument N" can still
            ' equal a known name such as INSNAME_10_5.
            If IncrementCounter Then UnknownCounter += 1
            ' IncrementCounter is Optional with a default of True, so a call that passes only two
            ' arguments always advances the counter for an unknown address. ByRef also needs a
            ' variable. If the caller passes a literal or an expression such as n + 0, VB passes a
            ' temporary copy instead. The increment is then lost, and the next call repeats the
            ' same number.
            Return Result
        End If

        ' Known instrument; return instrument name from Dictionary
        Return RomAddressInstrumentNamesDict(RomAddress)
    End Function

    ''' <summary>
    ''' Returns a known Song name based on the specified ROM address. 
    ''' </summary>
    ''' <param name="RomAddress">The ROM address to search the name for.</param>
    ''' <param name="UnknownCounter">Specifies what number of songs with an unknown name the given ROM address is. 
    ''' The value of this parameter will be incremented if hte function returns a generic name.</param>
    ''' <param name="IncrementCounter">When set to <c>True</c>, the value of <paramref name="UnknownCounter" /> will be incremented.</param>
    Public Function GetKnownSongName(RomAddress As UInt32, ByRef UnknownCounter As Integer, Optional IncrementCounter As Boolean = True) As String
        ' Unknown song; return generic name and increment counter
        If Not RomAddressSongNamesDict.ContainsKey(RomAddress) _
                OrElse String.IsNullOrEmpty(RomAddressSongNamesDict(RomAddress)) Then
            ' An absent or empty song name gives "Song " plus the caller's current counter, read
            ' before the increment.
            Dim Result = "Song " & UnknownCounter.ToString()
            ' With IncrementCounter False, repeated calls for different unknown songs all return
            ' the same "Song N".
            If IncrementCounter Then UnknownCounter += 1
            ' Each lookup function takes its own counter argument, and nothing stops a caller from
            ' passing one variable to several of them. Starting from 0, an unknown sample followed
            ' by an unknown song would give "Sample 0" and then "Song 1". Separate numbering needs
            ' separate counters.
            Return Result
        End If

        ' Known song; return song name from Dictionary
        Return RomAddressSongNamesDict(RomAddress)
    End Function

    ''' <summary>
    ''' Returns a known Sample Sheet name based on the specified ROM address. 
    ''' </summary>
    ''' <param name="RomAddress">The ROM address to search the name for.</param>
    ''' <param name="UnknownCounter">Specifies what number of Sample Sheets with an unknown name the given ROM address is. 
    ''' The value of this parameter will be incremented if hte function returns a generic name.</param>
    ''' <param name="IncrementCounter">When set to <c>True</c>, the value of <paramref name="UnknownCounter" /> will be incremented.</param>
    Public Function GetKnownSheetName(RomAddress As UInt32, ByRef UnknownCounter As Integer, Optional IncrementCounter As Boolean = True) As String
        ' Unknown sheet; return generic name and increment counter
        If Not RomAddressSheetNamesDict.ContainsKey(RomAddress) _
                OrElse String.IsNullOrEmpty(RomAddressSheetNamesDict(RomAddress)) Then
            ' Sub New leaves RomAddressSheetNamesDict empty, so ContainsKey is always False and
            ' every call lands here.
            Dim Result = "Sheet " & UnknownCounter.ToString()
            ' Every sheet lookup made with IncrementCounter True therefore advances the counter by
            ' one.
            If IncrementCounter Then UnknownCounter += 1
            ' With an empty table the address plays no part in the result; only UnknownCounter and
            ' IncrementCounter matter. A counter of 2 gives "Sheet 2" for any address and leaves 3
            ' behind. As in the other lookups, an entry whose name is Nothing or empty would also
            ' fall back to this branch.
            Return Result
        End If

        ' Known sheet; return sheet name from Dictionary
        Return RomAddressSheetNamesDict(RomAddress)
    End Function

    ''' <summary>
    ''' In a Module, Sub New is the shared constructor. It runs once, before the first member of the
    ''' module is used, and no caller invokes it. Dictionary.Add throws ArgumentException on a
    ''' repeated key. Here that surfaces as TypeInitializationException, and every later use of the
    ''' module in the process fails the same way. Each address must appear only once within its
    ''' table.
    ''' </summary>
    Sub New()
#Region "Collection Names"
        ' Collection 1 is at &HCF8000, and its first instrument is 4 past it at &HCF8004. No other
        ' collection shows that spacing.
        RomAddressCollectionNamesDict = New Dictionary(Of UInt32, String)()

        ' The order of the Add calls affects only enumeration order, which nothing here uses;
        ' lookups depend on the key alone. The collection addresses ascend with the collection
        ' number, from &HCF8000 for COLNAME_1 to &HDE81C1 for COLNAME_25.
        RomAddressCollectionNamesDict.Add(&HCF8000, COLNAME_1)
        ' The hexadecimal literals are Integer constants. Each one is positive and below
        ' &H1000000, so VB converts it to the UInt32 key at compile time. A literal of &H80000000
        ' or more is a negative Integer in VB and could not be converted to UInt32 this way.
        RomAddressCollectionNamesDict.Add(&HD0E20D, COLNAME_2)
        ' Each table is separate, so an address known in one table is unknown to the others.
        ' GetKnownCollectionName(&HD0E211, n) is given the first sample address of collection 2;
        ' it finds no key here and returns "Collection " plus n. Likewise,
        ' GetKnownSampleName(&HD0E20D, m) falls back to a generic sample name.
        RomAddressCollectionNamesDict.Add(&HD1B62A, COLNAME_3)
        RomAddressCollectionNamesDict.Add(&HD288CA, COLNAME_4)
        RomAddressCollectionNamesDict.Add(&HD2D9B6, COLNAME_5)
        RomAddressCollectionNamesDict.Add(&HD3933C, COLNAME_6)
        RomAddressCollectionNamesDict.Add(&HD3E812, COLNAME_7)
        RomAddressCollectionNamesDict.Add(&HD4B86C, COLNAME_8)
        RomAddressCollectionNamesDict.Add(&HD4F420, COLNAME_9)
        ' Collection 10 shows the address layout that every collection from 2 to 25 follows, in
        ' ascending order. The collection is at &HD5C844, its samples run from &HD5C848 to
        ' &HD5C87C, and its instruments from &HD68C0A to &HD68C5E. Its songs are at &HD68C88 and
        ' &HD69485, and COLNAME_11 follows at &HD698B7.
        RomAddressCollectionNamesDict.Add(&HD5C844, COLNAME_10)
        RomAddressCollectionNamesDict.Add(&HD698B7, COLNAME_11)
        RomAddressCollectionNamesDict.Add(&HD6EF9D, COLNAME_12)
        RomAddressCollectionNamesDict.Add(&HD7BF73, COLNAME_13)
        RomAddressCollectionNamesDict.Add(&HD899B2, COLNAME_14)
        RomAddressCollectionNamesDict.Add(&HD8EA8B, COLNAME_15)
        RomAddressCollectionNamesDict.Add(&HD9B67B, COLNAME_16)
        RomAddressCollectionNamesDict.Add(&HD9F5DD, COLNAME_17)
        RomAddressCollectionNamesDict.Add(&HDAB650, COLNAME_18)
        RomAddressCollectionNamesDict.Add(&HDAD63B, COLNAME_19)
        RomAddressCollectionNamesDict.Add(&HDBA40F, COLNAME_20)
        RomAddressCollectionNamesDict.Add(&HDBDF4F, COLNAME_21)
        RomAddressCollectionNamesDict.Add(&HDCAF6C, COLNAME_22)
        RomAddressCollectionNamesDict.Add(&HDCFAC7, COLNAME_23)
        RomAddressCollectionNamesDict.Add(&HDDB104, COLNAME_24)
        RomAddressCollectionNamesDict.Add(&HDE81C1, COLNAME_25)

#End Region
#Region "Song Names"
        ' Within each collection, the songs come after its instruments. Collection 2's last
        ' instrument is at &HD1AD71 and its first song at &HD1AD9B.
        RomAddressSongNamesDict = New Dictionary(Of UInt32, String)

        ' Collection 1 registers seven songs, the most of any collection, from &HCFBF16 to
        ' &HCFCB87.
        RomAddressSongNamesDict.Add(&HCFBF16, SNGNAME_1_1)
        ' Collection 1 is the one exception to that layout. Its instruments end at &HCF80E2, its
        ' songs follow from &HCFBF16 to &HCFCB87, and only then do its samples start, at &HCFCF85.
        RomAddressSongNamesDict.Add(&HCFC076, SNGNAME_1_2)
        RomAddressSongNamesDict.Add(&HCFC171, SNGNAME_1_3)
        RomAddressSongNamesDict.Add(&HCFC29F, SNGNAME_1_4)
        RomAddressSongNamesDict.Add(&HCFC2FC, SNGNAME_1_5)
        RomAddressSongNamesDict.Add(&HCFC86D, SNGNAME_1_6)
        RomAddressSongNamesDict.Add(&HCFCB87, SNGNAME_1_7)
        ' The distance from a collection's last instrument to its first song varies. Here it is
        ' &HD1AD9B − &HD1AD71 = &H2A (42). For collection 3 it is &HD2815E − &HD28132 = &H2C (44),
        ' and for collection 5 it is &HD38372 − &HD3834A = &H28 (40). Song addresses therefore
        ' have to be listed one by one.
        RomAddressSongNamesDict.Add(&HD1AD9B, SNGNAME_2_1)
        RomAddressSongNamesDict.Add(&HD1B30C, SNGNAME_2_2)
        RomAddressSongNamesDict.Add(&HD2815E, SNGNAME_3_1)
        RomAddressSongNamesDict.Add(&HD284E7, SNGNAME_3_2)
        RomAddressSongNamesDict.Add(&HD28699, SNGNAME_3_3)
        RomAddressSongNamesDict.Add(&HD2D40E, SNGNAME_4_1)
        RomAddressSongNamesDict.Add(&HD2D7ED, SNGNAME_4_2)
        RomAddressSongNamesDict.Add(&HD38372, SNGNAME_5_1)
        RomAddressSongNamesDict.Add(&HD3DE68, SNGNAME_6_1)
        RomAddressSongNamesDict.Add(&HD4B38E, SNGNAME_7_1)
        RomAddressSongNamesDict.Add(&HD4F17E, SNGNAME_8_1)
        RomAddressSongNamesDict.Add(&HD5BD62, SNGNAME_9_1)
        RomAddressSongNamesDict.Add(&HD68C88, SNGNAME_10_1)
        RomAddressSongNamesDict.Add(&HD69485, SNGNAME_10_2)
        RomAddressSongNamesDict.Add(&HD6E43B, SNGNAME_11_1)
        RomAddressSongNamesDict.Add(&HD6EF40, SNGNAME_11_2)
        RomAddressSongNamesDict.Add(&HD7BB49, SNGNAME_12_1)
        RomAddressSongNamesDict.Add(&HD88AB3, SNGNAME_13_1)
        RomAddressSongNamesDict.Add(&HD89323, SNGNAME_13_2)
        RomAddressSongNamesDict.Add(&HD89440, SNGNAME_13_3)
        RomAddressSongNamesDict.Add(&HD8E556, SNGNAME_14_1)
        RomAddressSongNamesDict.Add(&HD8E956, SNGNAME_14_2)
        RomAddressSongNamesDict.Add(&HD9B2CD, SNGNAME_15_1)
        ' Collection 16 registers four songs. Their gaps are &H16E, &H66 and &H352 (366, 102 and
        ' 850), so song spacing follows no fixed step.
        RomAddressSongNamesDict.Add(&HD9EFB3, SNGNAME_16_1)
        RomAddressSongNamesDict.Add(&HD9F121, SNGNAME_16_2)
        RomAddressSongNamesDict.Add(&HD9F187, SNGNAME_16_3)
        RomAddressSongNamesDict.Add(&HD9F4D9, SNGNAME_16_4)
        RomAddressSongNamesDict.Add(&HDAA351, SNGNAME_17_1)
        RomAddressSongNamesDict.Add(&HDAAB18, SNGNAME_17_2)
        RomAddressSongNamesDict.Add(&HDAD262, SNGNAME_18_1)
        RomAddressSongNamesDict.Add(&HDB9C57, SNGNAME_19_1)
        RomAddressSongNamesDict.Add(&HDBDE5F, SNGNAME_20_1)
        RomAddressSongNamesDict.Add(&HDC9D33, SNGNAME_21_1)
        RomAddressSongNamesDict.Add(&HDCFA90, SNGNAME_22_1)
        RomAddressSongNamesDict.Add(&HDDB0CB, SNGNAME_23_1)
        ' Collection 24's three songs run up to &HDE8164, just below &HDE81C1 for COLNAME_25.
        RomAddressSongNamesDict.Add(&HDDFC7E, SNGNAME_24_1)
        RomAddressSongNamesDict.Add(&HDE807E, SNGNAME_24_2)
        RomAddressSongNamesDict.Add(&HDE8164, SNGNAME_24_3)
        ' This is the largest key in any of the four filled tables. It lies &H28 (40) past
        ' collection 25's last instrument at &HDEC1A5, and no later collection address bounds it.
        RomAddressSongNamesDict.Add(&HDEC1CD, SNGNAME_25_1)
#End Region
#Region "Instrument Names"
        ' Entries in one collection are 6 apart, so the last address equals first + 6 × (count −
        ' 1).
        RomAddressInstrumentNamesDict = New Dictionary(Of UInt32, String)

        ' Collection 1 has 38 instruments: &HCF8004 + 6 × 37 (&HDE) = &HCF80E2.
        RomAddressInstrumentNamesDict.Add(&HCF8004, INSNAME_1_1)
        ' The Adds run in index order, so INSNAME_1_k sits at &HCF8004 + 6 × (k − 1). For k = 20
        ' that is &HCF8004 + &H72 = &HCF8076, the key registered for INSNAME_1_20.
        RomAddressInstrumentNamesDict.Add(&HCF800A, INSNAME_1_2)
        RomAddressInstrumentNamesDict.Add(&HCF8010, INSNAME_1_3)
        RomAddressInstrumentNamesDict.Add(&HCF8016, INSNAME_1_4)
        RomAddressInstrumentNamesDict.Add(&HCF801C, INSNAME_1_5)
        RomAddressInstrumentNamesDict.Add(&HCF8022, INSNAME_1_6)
        RomAddressInstrumentNamesDict.Add(&HCF8028, INSNAME_1_7)
        RomAddressInstrumentNamesDict.Add(&HCF802E, INSNAME_1_8)
        RomAddressInstrumentNamesDict.Add(&HCF8034, INSNAME_1_9)
        RomAddressInstrumentNamesDict.Add(&HCF803A, INSNAME_1_10)
        RomAddressInstrumentNamesDict.Add(&HCF8040, INSNAME_1_11)
        RomAddressInstrumentNamesDict.Add(&HCF8046, INSNAME_1_12)
        RomAddressInstrumentNamesDict.Add(&HCF804C, INSNAME_1_13)
        RomAddressInstrumentNamesDict.Add(&HCF8052, INSNAME_1_14)
        RomAddressInstrumentNamesDict.Add(&HCF8058, INSNAME_1_15)
        RomAddressInstrumentNamesDict.Add(&HCF805E, INSNAME_1_16)
        RomAddressInstrumentNamesDict.Add(&HCF8064, INSNAME_1_17)
        RomAddressInstrumentNamesDict.Add(&HCF806A, INSNAME_1_18)
        RomAddressInstrumentNamesDict.Add(&HCF8070, INSNAME_1_19)
        RomAddressInstrumentNamesDict.Add(&HCF8076, INSNAME_1_20)
        RomAddressInstrumentNamesDict.Add(&HCF807C, INSNAME_1_21)
        RomAddressInstrumentNamesDict.Add(&HCF8082, INSNAME_1_22)
        RomAddressInstrumentNamesDict.Add(&HCF8088, INSNAME_1_23)
        RomAddressInstrumentNamesDict.Add(&HCF808E, INSNAME_1_24)
        RomAddressInstrumentNamesDict.Add(&HCF8094, INSNAME_1_25)
        RomAddressInstrumentNamesDict.Add(&HCF809A, INSNAME_1_26)
        RomAddressInstrumentNamesDict.Add(&HCF80A0, INSNAME_1_27)
        RomAddressInstrumentNamesDict.Add(&HCF80A6, INSNAME_1_28)
        RomAddressInstrumentNamesDict.Add(&HCF80AC, INSNAME_1_29)
        RomAddressInstrumentNamesDict.Add(&HCF80B2, INSNAME_1_30)
        RomAddressInstrumentNamesDict.Add(&HCF80B8, INSNAME_1_31)
        RomAddressInstrumentNamesDict.Add(&HCF80BE, INSNAME_1_32)
        RomAddressInstrumentNamesDict.Add(&HCF80C4, INSNAME_1_33)
        RomAddressInstrumentNamesDict.Add(&HCF80CA, INSNAME_1_34)
        RomAddressInstrumentNamesDict.Add(&HCF80D0, INSNAME_1_35)
        RomAddressInstrumentNamesDict.Add(&HCF80D6, INSNAME_1_36)
        RomAddressInstrumentNamesDict.Add(&HCF80DC, INSNAME_1_37)
        RomAddressInstrumentNamesDict.Add(&HCF80E2, INSNAME_1_38)
        ' Collection 2 has 14 instruments: &HD1AD23 + 6 × 13 (&H4E) = &HD1AD71.
        RomAddressInstrumentNamesDict.Add(&HD1AD23, INSNAME_2_1)
        RomAddressInstrumentNamesDict.Add(&HD1AD29, INSNAME_2_2)
        RomAddressInstrumentNamesDict.Add(&HD1AD2F, INSNAME_2_3)
        RomAddressInstrumentNamesDict.Add(&HD1AD35, INSNAME_2_4)
        RomAddressInstrumentNamesDict.Add(&HD1AD3B, INSNAME_2_5)
        RomAddressInstrumentNamesDict.Add(&HD1AD41, INSNAME_2_6)
        RomAddressInstrumentNamesDict.Add(&HD1AD47, INSNAME_2_7)
        RomAddressInstrumentNamesDict.Add(&HD1AD4D, INSNAME_2_8)
        RomAddressInstrumentNamesDict.Add(&HD1AD53, INSNAME_2_9)
        RomAddressInstrumentNamesDict.Add(&HD1AD59, INSNAME_2_10)
        RomAddressInstrumentNamesDict.Add(&HD1AD5F, INSNAME_2_11)
        RomAddressInstrumentNamesDict.Add(&HD1AD65, INSNAME_2_12)
        RomAddressInstrumentNamesDict.Add(&HD1AD6B, INSNAME_2_13)
        RomAddressInstrumentNamesDict.Add(&HD1AD71, INSNAME_2_14)
        ' Collection 3 has only four instruments, &HD28120 to &HD28132 (3 × 6 = &H12).
        RomAddressInstrumentNamesDict.Add(&HD28120, INSNAME_3_1)
        RomAddressInstrumentNamesDict.Add(&HD28126, INSNAME_3_2)
        RomAddressInstrumentNamesDict.Add(&HD2812C, INSNAME_3_3)
        RomAddressInstrumentNamesDict.Add(&HD28132, INSNAME_3_4)
        ' Collection 4 has 15 instruments: &HD2D390 + 6 × 14 (&H54) = &HD2D3E4.
        RomAddressInstrumentNamesDict.Add(&HD2D390, INSNAME_4_1)
        RomAddressInstrumentNamesDict.Add(&HD2D396, INSNAME_4_2)
        RomAddressInstrumentNamesDict.Add(&HD2D39C, INSNAME_4_3)
        RomAddressInstrumentNamesDict.Add(&HD2D3A2, INSNAME_4_4)
        RomAddressInstrumentNamesDict.Add(&HD2D3A8, INSNAME_4_5)
        RomAddressInstrumentNamesDict.Add(&HD2D3AE, INSNAME_4_6)
        RomAddressInstrumentNamesDict.Add(&HD2D3B4, INSNAME_4_7)
        RomAddressInstrumentNamesDict.Add(&HD2D3BA, INSNAME_4_8)
        RomAddressInstrumentNamesDict.Add(&HD2D3C0, INSNAME_4_9)
        RomAddressInstrumentNamesDict.Add(&HD2D3C6, INSNAME_4_10)
        RomAddressInstrumentNamesDict.Add(&HD2D3CC, INSNAME_4_11)
        RomAddressInstrumentNamesDict.Add(&HD2D3D2, INSNAME_4_12)
        RomAddressInstrumentNamesDict.Add(&HD2D3D8, INSNAME_4_13)
        RomAddressInstrumentNamesDict.Add(&HD2D3DE, INSNAME_4_14)
        RomAddressInstrumentNamesDict.Add(&HD2D3E4, INSNAME_4_15)
        ' Collection 5 runs from &HD382FC to &HD3834A for its 14 names, 13 steps of 6 = &H4E.
        RomAddressInstrumentNamesDict.Add(&HD382FC, INSNAME_5_1)
        RomAddressInstrumentNamesDict.Add(&HD38302, INSNAME_5_2)
        RomAddressInstrumentNamesDict.Add(&HD38308, INSNAME_5_3)
        RomAddressInstrumentNamesDict.Add(&HD3830E, INSNAME_5_4)
        RomAddressInstrumentNamesDict.Add(&HD38314, INSNAME_5_5)
        RomAddressInstrumentNamesDict.Add(&HD3831A, INSNAME_5_6)
        RomAddressInstrumentNamesDict.Add(&HD38320, INSNAME_5_7)
        RomAddressInstrumentNamesDict.Add(&HD38326, INSNAME_5_8)
        RomAddressInstrumentNamesDict.Add(&HD3832C, INSNAME_5_9)
        RomAddressInstrumentNamesDict.Add(&HD38332, INSNAME_5_10)
        RomAddressInstrumentNamesDict.Add(&HD38338, INSNAME_5_11)
        RomAddressInstrumentNamesDict.Add(&HD3833E, INSNAME_5_12)
        RomAddressInstrumentNamesDict.Add(&HD38344, INSNAME_5_13)
        RomAddressInstrumentNamesDict.Add(&HD3834A, INSNAME_5_14)
        ' Collection 6: &HD3DDF2 + &H4E = &HD3DE40, again for 14 names.
        RomAddressInstrumentNamesDict.Add(&HD3DDF2, INSNAME_6_1)
        RomAddressInstrumentNamesDict.Add(&HD3DDF8, INSNAME_6_2)
        RomAddressInstrumentNamesDict.Add(&HD3DDFE, INSNAME_6_3)
        RomAddressInstrumentNamesDict.Add(&HD3DE04, INSNAME_6_4)
        RomAddressInstrumentNamesDict.Add(&HD3DE0A, INSNAME_6_5)
        RomAddressInstrumentNamesDict.Add(&HD3DE10, INSNAME_6_6)
        RomAddressInstrumentNamesDict.Add(&HD3DE16, INSNAME_6_7)
        RomAddressInstrumentNamesDict.Add(&HD3DE1C, INSNAME_6_8)
        RomAddressInstrumentNamesDict.Add(&HD3DE22, INSNAME_6_9)
        RomAddressInstrumentNamesDict.Add(&HD3DE28, INSNAME_6_10)
        RomAddressInstrumentNamesDict.Add(&HD3DE2E, INSNAME_6_11)
        RomAddressInstrumentNamesDict.Add(&HD3DE34, INSNAME_6_12)
        RomAddressInstrumentNamesDict.Add(&HD3DE3A, INSNAME_6_13)
        RomAddressInstrumentNamesDict.Add(&HD3DE40, INSNAME_6_14)
        ' Collection 7: &HD4B318 + &H4E = &HD4B366, for 14 names.
        RomAddressInstrumentNamesDict.Add(&HD4B318, INSNAME_7_1)
        RomAddressInstrumentNamesDict.Add(&HD4B31E, INSNAME_7_2)
        RomAddressInstrumentNamesDict.Add(&HD4B324, INSNAME_7_3)
        RomAddressInstrumentNamesDict.Add(&HD4B32A, INSNAME_7_4)
        RomAddressInstrumentNamesDict.Add(&HD4B330, INSNAME_7_5)
        RomAddressInstrumentNamesDict.Add(&HD4B336, INSNAME_7_6)
        RomAddressInstrumentNamesDict.Add(&HD4B33C, INSNAME_7_7)
        RomAddressInstrumentNamesDict.Add(&HD4B342, INSNAME_7_8)
        RomAddressInstrumentNamesDict.Add(&HD4B348, INSNAME_7_9)
        RomAddressInstrumentNamesDict.Add(&HD4B34E, INSNAME_7_10)
        RomAddressInstrumentNamesDict.Add(&HD4B354, INSNAME_7_11)
        RomAddressInstrumentNamesDict.Add(&HD4B35A, INSNAME_7_12)
        RomAddressInstrumentNamesDict.Add(&HD4B360, INSNAME_7_13)
        RomAddressInstrumentNamesDict.Add(&HD4B366, INSNAME_7_14)
        ' Collections 8 and 9 have 15 names each, spanning 14 steps of 6 = &H54: &HD4F102 to
        ' &HD4F156, and &HD5BCE6 to &HD5BD3A.
        RomAddressInstrumentNamesDict.Add(&HD4F102, INSNAME_8_1)
        RomAddressInstrumentNamesDict.Add(&HD4F108, INSNAME_8_2)
        RomAddressInstrumentNamesDict.Add(&HD4F10E, INSNAME_8_3)
        RomAddressInstrumentNamesDict.Add(&HD4F114, INSNAME_8_4)
        RomAddressInstrumentNamesDict.Add(&HD4F11A, INSNAME_8_5)
        RomAddressInstrumentNamesDict.Add(&HD4F120, INSNAME_8_6)
        RomAddressInstrumentNamesDict.Add(&HD4F126, INSNAME_8_7)
        RomAddressInstrumentNamesDict.Add(&HD4F12C, INSNAME_8_8)
        RomAddressInstrumentNamesDict.Add(&HD4F132, INSNAME_8_9)
        RomAddressInstrumentNamesDict.Add(&HD4F138, INSNAME_8_10)
        RomAddressInstrumentNamesDict.Add(&HD4F13E, INSNAME_8_11)
        RomAddressInstrumentNamesDict.Add(&HD4F144, INSNAME_8_12)
        RomAddressInstrumentNamesDict.Add(&HD4F14A, INSNAME_8_13)
        RomAddressInstrumentNamesDict.Add(&HD4F150, INSNAME_8_14)
        RomAddressInstrumentNamesDict.Add(&HD4F156, INSNAME_8_15)
        RomAddressInstrumentNamesDict.Add(&HD5BCE6, INSNAME_9_1)
        RomAddressInstrumentNamesDict.Add(&HD5BCEC, INSNAME_9_2)
        RomAddressInstrumentNamesDict.Add(&HD5BCF2, INSNAME_9_3)
        RomAddressInstrumentNamesDict.Add(&HD5BCF8, INSNAME_9_4)
        RomAddressInstrumentNamesDict.Add(&HD5BCFE, INSNAME_9_5)
        RomAddressInstrumentNamesDict.Add(&HD5BD04, INSNAME_9_6)
        RomAddressInstrumentNamesDict.Add(&HD5BD0A, INSNAME_9_7)
        RomAddressInstrumentNamesDict.Add(&HD5BD10, INSNAME_9_8)
        RomAddressInstrumentNamesDict.Add(&HD5BD16, INSNAME_9_9)
        RomAddressInstrumentNamesDict.Add(&HD5BD1C, INSNAME_9_10)
        RomAddressInstrumentNamesDict.Add(&HD5BD22, INSNAME_9_11)
        RomAddressInstrumentNamesDict.Add(&HD5BD28, INSNAME_9_12)
        RomAddressInstrumentNamesDict.Add(&HD5BD2E, INSNAME_9_13)
        RomAddressInstrumentNamesDict.Add(&HD5BD34, INSNAME_9_14)
        RomAddressInstrumentNamesDict.Add(&HD5BD3A, INSNAME_9_15)
        ' Collection 10 runs from &HD68C0A to &HD68C5E. INSNAME_10_5 is the fifth entry, at
        ' &HD68C0A + 4 × 6 = &HD68C22. A lookup of &HD68C22 returns the known text "Instrument 2"
        ' and does not touch the counter.
        RomAddressInstrumentNamesDict.Add(&HD68C0A, INSNAME_10_1)
        RomAddressInstrumentNamesDict.Add(&HD68C10, INSNAME_10_2)
        RomAddressInstrumentNamesDict.Add(&HD68C16, INSNAME_10_3)
        RomAddressInstrumentNamesDict.Add(&HD68C1C, INSNAME_10_4)
        RomAddressInstrumentNamesDict.Add(&HD68C22, INSNAME_10_5)
        RomAddressInstrumentNamesDict.Add(&HD68C28, INSNAME_10_6)
        RomAddressInstrumentNamesDict.Add(&HD68C2E, INSNAME_10_7)
        RomAddressInstrumentNamesDict.Add(&HD68C34, INSNAME_10_8)
        RomAddressInstrumentNamesDict.Add(&HD68C3A, INSNAME_10_9)
        RomAddressInstrumentNamesDict.Add(&HD68C40, INSNAME_10_10)
        RomAddressInstrumentNamesDict.Add(&HD68C46, INSNAME_10_11)
        RomAddressInstrumentNamesDict.Add(&HD68C4C, INSNAME_10_12)
        RomAddressInstrumentNamesDict.Add(&HD68C52, INSNAME_10_13)
        RomAddressInstrumentNamesDict.Add(&HD68C58, INSNAME_10_14)
        RomAddressInstrumentNamesDict.Add(&HD68C5E, INSNAME_10_15)
        ' Collection 11 starts at an odd address, &HD6E3BD. The 6-step rule still holds, ending at
        ' &HD6E3BD + &H54 = &HD6E411.
        RomAddressInstrumentNamesDict.Add(&HD6E3BD, INSNAME_11_1)
        RomAddressInstrumentNamesDict.Add(&HD6E3C3, INSNAME_11_2)
        RomAddressInstrumentNamesDict.Add(&HD6E3C9, INSNAME_11_3)
        RomAddressInstrumentNamesDict.Add(&HD6E3CF, INSNAME_11_4)
        RomAddressInstrumentNamesDict.Add(&HD6E3D5, INSNAME_11_5)
        RomAddressInstrumentNamesDict.Add(&HD6E3DB, INSNAME_11_6)
        RomAddressInstrumentNamesDict.Add(&HD6E3E1, INSNAME_11_7)
        RomAddressInstrumentNamesDict.Add(&HD6E3E7, INSNAME_11_8)
        RomAddressInstrumentNamesDict.Add(&HD6E3ED, INSNAME_11_9)
        RomAddressInstrumentNamesDict.Add(&HD6E3F3, INSNAME_11_10)
        RomAddressInstrumentNamesDict.Add(&HD6E3F9, INSNAME_11_11)
        RomAddressInstrumentNamesDict.Add(&HD6E3FF, INSNAME_11_12)
        RomAddressInstrumentNamesDict.Add(&HD6E405, INSNAME_11_13)
        RomAddressInstrumentNamesDict.Add(&HD6E40B, INSNAME_11_14)
        RomAddressInstrumentNamesDict.Add(&HD6E411, INSNAME_11_15)
        ' Collections 12 and 13 have 14 names each: &HD7BAD3 + &H4E = &HD7BB21, and &HD88A39 +
        ' &H4E = &HD88A87. Odd start addresses change nothing, since keys are compared exactly.
        RomAddressInstrumentNamesDict.Add(&HD7BAD3, INSNAME_12_1)
        RomAddressInstrumentNamesDict.Add(&HD7BAD9, INSNAME_12_2)
        RomAddressInstrumentNamesDict.Add(&HD7BADF, INSNAME_12_3)
        RomAddressInstrumentNamesDict.Add(&HD7BAE5, INSNAME_12_4)
        RomAddressInstrumentNamesDict.Add(&HD7BAEB, INSNAME_12_5)
        RomAddressInstrumentNamesDict.Add(&HD7BAF1, INSNAME_12_6)
        RomAddressInstrumentNamesDict.Add(&HD7BAF7, INSNAME_12_7)
        RomAddressInstrumentNamesDict.Add(&HD7BAFD, INSNAME_12_8)
        RomAddressInstrumentNamesDict.Add(&HD7BB03, INSNAME_12_9)
        RomAddressInstrumentNamesDict.Add(&HD7BB09, INSNAME_12_10)
        RomAddressInstrumentNamesDict.Add(&HD7BB0F, INSNAME_12_11)
        RomAddressInstrumentNamesDict.Add(&HD7BB15, INSNAME_12_12)
        RomAddressInstrumentNamesDict.Add(&HD7BB1B, INSNAME_12_13)
        RomAddressInstrumentNamesDict.Add(&HD7BB21, INSNAME_12_14)
        RomAddressInstrumentNamesDict.Add(&HD88A39, INSNAME_13_1)
        RomAddressInstrumentNamesDict.Add(&HD88A3F, INSNAME_13_2)
        RomAddressInstrumentNamesDict.Add(&HD88A45, INSNAME_13_3)
        RomAddressInstrumentNamesDict.Add(&HD88A4B, INSNAME_13_4)
        RomAddressInstrumentNamesDict.Add(&HD88A51, INSNAME_13_5)
        RomAddressInstrumentNamesDict.Add(&HD88A57, INSNAME_13_6)
        RomAddressInstrumentNamesDict.Add(&HD88A5D, INSNAME_13_7)
        RomAddressInstrumentNamesDict.Add(&HD88A63, INSNAME_13_8)
        RomAddressInstrumentNamesDict.Add(&HD88A69, INSNAME_13_9)
        RomAddressInstrumentNamesDict.Add(&HD88A6F, INSNAME_13_10)
        RomAddressInstrumentNamesDict.Add(&HD88A75, INSNAME_13_11)
        RomAddressInstrumentNamesDict.Add(&HD88A7B, INSNAME_13_12)
        RomAddressInstrumentNamesDict.Add(&HD88A81, INSNAME_13_13)
        RomAddressInstrumentNamesDict.Add(&HD88A87, INSNAME_13_14)
        ' Collections 14 to 18 each have 15 names spanning &H54, for example &HD8E4D8 to &HD8E52C
        ' and &HDAD1E6 to &HDAD23A.
        RomAddressInstrumentNamesDict.Add(&HD8E4D8, INSNAME_14_1)
        RomAddressInstrumentNamesDict.Add(&HD8E4DE, INSNAME_14_2)
        RomAddressInstrumentNamesDict.Add(&HD8E4E4, INSNAME_14_3)
        RomAddressInstrumentNamesDict.Add(&HD8E4EA, INSNAME_14_4)
        RomAddressInstrumentNamesDict.Add(&HD8E4F0, INSNAME_14_5)
        RomAddressInstrumentNamesDict.Add(&HD8E4F6, INSNAME_14_6)
        RomAddressInstrumentNamesDict.Add(&HD8E4FC, INSNAME_14_7)
        RomAddressInstrumentNamesDict.Add(&HD8E502, INSNAME_14_8)
        RomAddressInstrumentNamesDict.Add(&HD8E508, INSNAME_14_9)
        RomAddressInstrumentNamesDict.Add(&HD8E50E, INSNAME_14_10)
        RomAddressInstrumentNamesDict.Add(&HD8E514, INSNAME_14_11)
        RomAddressInstrumentNamesDict.Add(&HD8E51A, INSNAME_14_12)
        RomAddressInstrumentNamesDict.Add(&HD8E520, INSNAME_14_13)
        RomAddressInstrumentNamesDict.Add(&HD8E526, INSNAME_14_14)
        RomAddressInstrumentNamesDict.Add(&HD8E52C, INSNAME_14_15)
        RomAddressInstrumentNamesDict.Add(&HD9B251, INSNAME_15_1)
        RomAddressInstrumentNamesDict.Add(&HD9B257, INSNAME_15_2)
        RomAddressInstrumentNamesDict.Add(&HD9B25D, INSNAME_15_3)
        RomAddressInstrumentNamesDict.Add(&HD9B263, INSNAME_15_4)
        RomAddressInstrumentNamesDict.Add(&HD9B269, INSNAME_15_5)
        RomAddressInstrumentNamesDict.Add(&HD9B26F, INSNAME_15_6)
        RomAddressInstrumentNamesDict.Add(&HD9B275, INSNAME_15_7)
        RomAddressInstrumentNamesDict.Add(&HD9B27B, INSNAME_15_8)
        RomAddressInstrumentNamesDict.Add(&HD9B281, INSNAME_15_9)
        RomAddressInstrumentNamesDict.Add(&HD9B287, INSNAME_15_10)
        RomAddressInstrumentNamesDict.Add(&HD9B28D, INSNAME_15_11)
        RomAddressInstrumentNamesDict.Add(&HD9B293, INSNAME_15_12)
        RomAddressInstrumentNamesDict.Add(&HD9B299, INSNAME_15_13)
        RomAddressInstrumentNamesDict.Add(&HD9B29F, INSNAME_15_14)
        RomAddressInstrumentNamesDict.Add(&HD9B2A5, INSNAME_15_15)
        RomAddressInstrumentNamesDict.Add(&HD9EF31, INSNAME_16_1)
        RomAddressInstrumentNamesDict.Add(&HD9EF37, INSNAME_16_2)
        RomAddressInstrumentNamesDict.Add(&HD9EF3D, INSNAME_16_3)
        RomAddressInstrumentNamesDict.Add(&HD9EF43, INSNAME_16_4)
        RomAddressInstrumentNamesDict.Add(&HD9EF49, INSNAME_16_5)
        RomAddressInstrumentNamesDict.Add(&HD9EF4F, INSNAME_16_6)
        RomAddressInstrumentNamesDict.Add(&HD9EF55, INSNAME_16_7)
        RomAddressInstrumentNamesDict.Add(&HD9EF5B, INSNAME_16_8)
        RomAddressInstrumentNamesDict.Add(&HD9EF61, INSNAME_16_9)
        RomAddressInstrumentNamesDict.Add(&HD9EF67, INSNAME_16_10)
        RomAddressInstrumentNamesDict.Add(&HD9EF6D, INSNAME_16_11)
        RomAddressInstrumentNamesDict.Add(&HD9EF73, INSNAME_16_12)
        RomAddressInstrumentNamesDict.Add(&HD9EF79, INSNAME_16_13)
        RomAddressInstrumentNamesDict.Add(&HD9EF7F, INSNAME_16_14)
        RomAddressInstrumentNamesDict.Add(&HD9EF85, INSNAME_16_15)
        RomAddressInstrumentNamesDict.Add(&HDAA2D3, INSNAME_17_1)
        RomAddressInstrumentNamesDict.Add(&HDAA2D9, INSNAME_17_2)
        RomAddressInstrumentNamesDict.Add(&HDAA2DF, INSNAME_17_3)
        RomAddressInstrumentNamesDict.Add(&HDAA2E5, INSNAME_17_4)
        RomAddressInstrumentNamesDict.Add(&HDAA2EB, INSNAME_17_5)
        RomAddressInstrumentNamesDict.Add(&HDAA2F1, INSNAME_17_6)
        RomAddressInstrumentNamesDict.Add(&HDAA2F7, INSNAME_17_7)
        RomAddressInstrumentNamesDict.Add(&HDAA2FD, INSNAME_17_8)
        RomAddressInstrumentNamesDict.Add(&HDAA303, INSNAME_17_9)
        RomAddressInstrumentNamesDict.Add(&HDAA309, INSNAME_17_10)
        RomAddressInstrumentNamesDict.Add(&HDAA30F, INSNAME_17_11)
        RomAddressInstrumentNamesDict.Add(&HDAA315, INSNAME_17_12)
        RomAddressInstrumentNamesDict.Add(&HDAA31B, INSNAME_17_13)
        RomAddressInstrumentNamesDict.Add(&HDAA321, INSNAME_17_14)
        RomAddressInstrumentNamesDict.Add(&HDAA327, INSNAME_17_15)
        RomAddressInstrumentNamesDict.Add(&HDAD1E6, INSNAME_18_1)
        RomAddressInstrumentNamesDict.Add(&HDAD1EC, INSNAME_18_2)
        RomAddressInstrumentNamesDict.Add(&HDAD1F2, INSNAME_18_3)
        RomAddressInstrumentNamesDict.Add(&HDAD1F8, INSNAME_18_4)
        RomAddressInstrumentNamesDict.Add(&HDAD1FE, INSNAME_18_5)
        RomAddressInstrumentNamesDict.Add(&HDAD204, INSNAME_18_6)
        RomAddressInstrumentNamesDict.Add(&HDAD20A, INSNAME_18_7)
        RomAddressInstrumentNamesDict.Add(&HDAD210, INSNAME_18_8)
        RomAddressInstrumentNamesDict.Add(&HDAD216, INSNAME_18_9)
        RomAddressInstrumentNamesDict.Add(&HDAD21C, INSNAME_18_10)
        RomAddressInstrumentNamesDict.Add(&HDAD222, INSNAME_18_11)
        RomAddressInstrumentNamesDict.Add(&HDAD228, INSNAME_18_12)
        RomAddressInstrumentNamesDict.Add(&HDAD22E, INSNAME_18_13)
        RomAddressInstrumentNamesDict.Add(&HDAD234, INSNAME_18_14)
        RomAddressInstrumentNamesDict.Add(&HDAD23A, INSNAME_18_15)
        ' Collection 19 runs from &HDB9BE1 to &HDB9C2F (&H4E, 14 names). The two "Instrument"
        ' names are the ninth and tenth entries, at &HDB9BE1 + 8 × 6 = &HDB9C11 and at &HDB9C17.
        RomAddressInstrumentNamesDict.Add(&HDB9BE1, INSNAME_19_1)
        RomAddressInstrumentNamesDict.Add(&HDB9BE7, INSNAME_19_2)
        RomAddressInstrumentNamesDict.Add(&HDB9BED, INSNAME_19_3)
        RomAddressInstrumentNamesDict.Add(&HDB9BF3, INSNAME_19_4)
        RomAddressInstrumentNamesDict.Add(&HDB9BF9, INSNAME_19_5)
        RomAddressInstrumentNamesDict.Add(&HDB9BFF, INSNAME_19_6)
        RomAddressInstrumentNamesDict.Add(&HDB9C05, INSNAME_19_7)
        RomAddressInstrumentNamesDict.Add(&HDB9C0B, INSNAME_19_8)
        RomAddressInstrumentNamesDict.Add(&HDB9C11, INSNAME_19_9)
        RomAddressInstrumentNamesDict.Add(&HDB9C17, INSNAME_19_10)
        RomAddressInstrumentNamesDict.Add(&HDB9C1D, INSNAME_19_11)
        RomAddressInstrumentNamesDict.Add(&HDB9C23, INSNAME_19_12)
        RomAddressInstrumentNamesDict.Add(&HDB9C29, INSNAME_19_13)
        RomAddressInstrumentNamesDict.Add(&HDB9C2F, INSNAME_19_14)
        ' Collection 20: &HDBDDE3 + &H54 = &HDBDE37, for 15 names.
        RomAddressInstrumentNamesDict.Add(&HDBDDE3, INSNAME_20_1)
        RomAddressInstrumentNamesDict.Add(&HDBDDE9, INSNAME_20_2)
        RomAddressInstrumentNamesDict.Add(&HDBDDEF, INSNAME_20_3)
        RomAddressInstrumentNamesDict.Add(&HDBDDF5, INSNAME_20_4)
        RomAddressInstrumentNamesDict.Add(&HDBDDFB, INSNAME_20_5)
        RomAddressInstrumentNamesDict.Add(&HDBDE01, INSNAME_20_6)
        RomAddressInstrumentNamesDict.Add(&HDBDE07, INSNAME_20_7)
        RomAddressInstrumentNamesDict.Add(&HDBDE0D, INSNAME_20_8)
        RomAddressInstrumentNamesDict.Add(&HDBDE13, INSNAME_20_9)
        RomAddressInstrumentNamesDict.Add(&HDBDE19, INSNAME_20_10)
        RomAddressInstrumentNamesDict.Add(&HDBDE1F, INSNAME_20_11)
        RomAddressInstrumentNamesDict.Add(&HDBDE25, INSNAME_20_12)
        RomAddressInstrumentNamesDict.Add(&HDBDE2B, INSNAME_20_13)
        RomAddressInstrumentNamesDict.Add(&HDBDE31, INSNAME_20_14)
        RomAddressInstrumentNamesDict.Add(&HDBDE37, INSNAME_20_15)
        ' Collection 21 has ten instruments: &HDC9CD5 + 6 × 9 (&H36) = &HDC9D0B.
        RomAddressInstrumentNamesDict.Add(&HDC9CD5, INSNAME_21_1)
        RomAddressInstrumentNamesDict.Add(&HDC9CDB, INSNAME_21_2)
        RomAddressInstrumentNamesDict.Add(&HDC9CE1, INSNAME_21_3)
        RomAddressInstrumentNamesDict.Add(&HDC9CE7, INSNAME_21_4)
        RomAddressInstrumentNamesDict.Add(&HDC9CED, INSNAME_21_5)
        RomAddressInstrumentNamesDict.Add(&HDC9CF3, INSNAME_21_6)
        RomAddressInstrumentNamesDict.Add(&HDC9CF9, INSNAME_21_7)
        RomAddressInstrumentNamesDict.Add(&HDC9CFF, INSNAME_21_8)
        RomAddressInstrumentNamesDict.Add(&HDC9D05, INSNAME_21_9)
        RomAddressInstrumentNamesDict.Add(&HDC9D0B, INSNAME_21_10)
        ' Collections 22 and 23 each register two instruments 6 apart: &HDCFA62 and &HDCFA68, then
        ' &HDDB09D and &HDDB0A3.
        RomAddressInstrumentNamesDict.Add(&HDCFA62, INSNAME_22_1)
        RomAddressInstrumentNamesDict.Add(&HDCFA68, INSNAME_22_2)
        RomAddressInstrumentNamesDict.Add(&HDDB09D, INSNAME_23_1)
        RomAddressInstrumentNamesDict.Add(&HDDB0A3, INSNAME_23_2)
        ' Collection 24 has 13 instruments: &HDDFC0A + 6 × 12 (&H48) = &HDDFC52.
        RomAddressInstrumentNamesDict.Add(&HDDFC0A, INSNAME_24_1)
        RomAddressInstrumentNamesDict.Add(&HDDFC10, INSNAME_24_2)
        RomAddressInstrumentNamesDict.Add(&HDDFC16, INSNAME_24_3)
        RomAddressInstrumentNamesDict.Add(&HDDFC1C, INSNAME_24_4)
        RomAddressInstrumentNamesDict.Add(&HDDFC22, INSNAME_24_5)
        RomAddressInstrumentNamesDict.Add(&HDDFC28, INSNAME_24_6)
        RomAddressInstrumentNamesDict.Add(&HDDFC2E, INSNAME_24_7)
        RomAddressInstrumentNamesDict.Add(&HDDFC34, INSNAME_24_8)
        RomAddressInstrumentNamesDict.Add(&HDDFC3A, INSNAME_24_9)
        RomAddressInstrumentNamesDict.Add(&HDDFC40, INSNAME_24_10)
        RomAddressInstrumentNamesDict.Add(&HDDFC46, INSNAME_24_11)
        RomAddressInstrumentNamesDict.Add(&HDDFC4C, INSNAME_24_12)
        RomAddressInstrumentNamesDict.Add(&HDDFC52, INSNAME_24_13)
        ' Collection 25 has 14 instruments: &HDEC157 + &H4E = &HDEC1A5.
        RomAddressInstrumentNamesDict.Add(&HDEC157, INSNAME_25_1)
        RomAddressInstrumentNamesDict.Add(&HDEC15D, INSNAME_25_2)
        RomAddressInstrumentNamesDict.Add(&HDEC163, INSNAME_25_3)
        RomAddressInstrumentNamesDict.Add(&HDEC169, INSNAME_25_4)
        RomAddressInstrumentNamesDict.Add(&HDEC16F, INSNAME_25_5)
        RomAddressInstrumentNamesDict.Add(&HDEC175, INSNAME_25_6)
        RomAddressInstrumentNamesDict.Add(&HDEC17B, INSNAME_25_7)
        RomAddressInstrumentNamesDict.Add(&HDEC181, INSNAME_25_8)
        RomAddressInstrumentNamesDict.Add(&HDEC187, INSNAME_25_9)
        RomAddressInstrumentNamesDict.Add(&HDEC18D, INSNAME_25_10)
        RomAddressInstrumentNamesDict.Add(&HDEC193, INSNAME_25_11)
        RomAddressInstrumentNamesDict.Add(&HDEC199, INSNAME_25_12)
        RomAddressInstrumentNamesDict.Add(&HDEC19F, INSNAME_25_13)
        RomAddressInstrumentNamesDict.Add(&HDEC1A5, INSNAME_25_14)
#End Region
#Region "Sample Names"
        ' For collections 2 to 25, the first sample address is 4 past the collection address, e.g.
        ' &HD0E20D → &HD0E211. Collection 1 does not follow this; its samples start at &HCFCF85.
        RomAddressSampleNamesDict = New Dictionary(Of UInt32, String)

        ' Collection 1's samples are mostly 4 apart. &HCFCFAD → &HCFCFB5 is 8, and the last step,
        ' &HCFCFF9 → &HCFD005, is 12.
        RomAddressSampleNamesDict.Add(&HCFCF85, SNDNAME_1_1)
        ' The spacing tracks the instrument lists. In every collection, the step from one sample
        ' to the next is 4 times the number of INSNAME entries that share the earlier sample's
        ' base name. Here &HCFCFAD to &HCFCFB5 is 8 for the two String Ensemble A entries, and
        ' &HCFCFF9 to &HCFD005 is 12 for the three Synth Pad B entries. For the empty SNDNAME_10_4
        ' and SNDNAME_19_4, the count is that of the "Instrument" names in the same position.
        RomAddressSampleNamesDict.Add(&HCFCF89, SNDNAME_1_2)
        RomAddressSampleNamesDict.Add(&HCFCF8D, SNDNAME_1_3)
        RomAddressSampleNamesDict.Add(&HCFCF91, SNDNAME_1_4)
        RomAddressSampleNamesDict.Add(&HCFCF95, SNDNAME_1_5)
        RomAddressSampleNamesDict.Add(&HCFCF99, SNDNAME_1_6)
        RomAddressSampleNamesDict.Add(&HCFCF9D, SNDNAME_1_7)
        RomAddressSampleNamesDict.Add(&HCFCFA1, SNDNAME_1_8)
        RomAddressSampleNamesDict.Add(&HCFCFA5, SNDNAME_1_9)
        RomAddressSampleNamesDict.Add(&HCFCFA9, SNDNAME_1_10)
        RomAddressSampleNamesDict.Add(&HCFCFAD, SNDNAME_1_11)
        RomAddressSampleNamesDict.Add(&HCFCFB5, SNDNAME_1_12)
        RomAddressSampleNamesDict.Add(&HCFCFB9, SNDNAME_1_13)
        RomAddressSampleNamesDict.Add(&HCFCFBD, SNDNAME_1_14)
        RomAddressSampleNamesDict.Add(&HCFCFC1, SNDNAME_1_15)
        RomAddressSampleNamesDict.Add(&HCFCFC5, SNDNAME_1_16)
        RomAddressSampleNamesDict.Add(&HCFCFC9, SNDNAME_1_17)
        ' &HCFCFC9 to &HCFCFD1 is 8, matching the two Tone B instrument entries. The steps after
        ' it are 4 until Synth Bass A, Synth Pad A and Crash Cymbal, whose two entries each match
        ' steps of 8.
        RomAddressSampleNamesDict.Add(&HCFCFD1, SNDNAME_1_18)
        RomAddressSampleNamesDict.Add(&HCFCFD5, SNDNAME_1_19)
        RomAddressSampleNamesDict.Add(&HCFCFD9, SNDNAME_1_20)
        RomAddressSampleNamesDict.Add(&HCFCFDD, SNDNAME_1_21)
        RomAddressSampleNamesDict.Add(&HCFCFE1, SNDNAME_1_22)
        RomAddressSampleNamesDict.Add(&HCFCFE9, SNDNAME_1_23)
        RomAddressSampleNamesDict.Add(&HCFCFF1, SNDNAME_1_24)
        RomAddressSampleNamesDict.Add(&HCFCFF9, SNDNAME_1_25)
        RomAddressSampleNamesDict.Add(&HCFD005, SNDNAME_1_26)
        ' Collection 2's steps are 4, 8, 8 and 12, running from &HD0E211 to &HD0E231.
        RomAddressSampleNamesDict.Add(&HD0E211, SNDNAME_2_1)
        ' Collection 2's steps of 4, 8, 8 and 12 match its instrument groups of 1, 2, 2 and 3, for
        ' Synth Bass A, Synth Pad A, Crash Cymbal and Synth Pad B.
        RomAddressSampleNamesDict.Add(&HD0E215, SNDNAME_2_2)
        RomAddressSampleNamesDict.Add(&HD0E21D, SNDNAME_2_3)
        RomAddressSampleNamesDict.Add(&HD0E225, SNDNAME_2_4)
        RomAddressSampleNamesDict.Add(&HD0E231, SNDNAME_2_5)
        RomAddressSampleNamesDict.Add(&HD1B62E, SNDNAME_3_1)
        RomAddressSampleNamesDict.Add(&HD1B632, SNDNAME_3_2)
        RomAddressSampleNamesDict.Add(&HD1B636, SNDNAME_3_3)
        RomAddressSampleNamesDict.Add(&HD1B63A, SNDNAME_3_4)
        ' In collection 4, &HD288D6 to &HD288DE and &HD288DE to &HD288E6 are both 8. They match
        ' the two Synth String A and two Choir A instrument names.
        RomAddressSampleNamesDict.Add(&HD288CE, SNDNAME_4_1)
        RomAddressSampleNamesDict.Add(&HD288D2, SNDNAME_4_2)
        RomAddressSampleNamesDict.Add(&HD288D6, SNDNAME_4_3)
        RomAddressSampleNamesDict.Add(&HD288DE, SNDNAME_4_4)
        RomAddressSampleNamesDict.Add(&HD288E6, SNDNAME_4_5)
        RomAddressSampleNamesDict.Add(&HD288EA, SNDNAME_4_6)
        RomAddressSampleNamesDict.Add(&HD288EE, SNDNAME_4_7)
        RomAddressSampleNamesDict.Add(&HD2D9BA, SNDNAME_5_1)
        RomAddressSampleNamesDict.Add(&HD2D9BE, SNDNAME_5_2)
        RomAddressSampleNamesDict.Add(&HD2D9C2, SNDNAME_5_3)
        RomAddressSampleNamesDict.Add(&HD2D9C6, SNDNAME_5_4)
        RomAddressSampleNamesDict.Add(&HD39340, SNDNAME_6_1)
        RomAddressSampleNamesDict.Add(&HD39344, SNDNAME_6_2)
        RomAddressSampleNamesDict.Add(&HD39348, SNDNAME_6_3)
        RomAddressSampleNamesDict.Add(&HD3934C, SNDNAME_6_4)
        RomAddressSampleNamesDict.Add(&HD39350, SNDNAME_6_5)
        RomAddressSampleNamesDict.Add(&HD39354, SNDNAME_6_6)
        RomAddressSampleNamesDict.Add(&HD39358, SNDNAME_6_7)
        RomAddressSampleNamesDict.Add(&HD3935C, SNDNAME_6_8)
        RomAddressSampleNamesDict.Add(&HD39360, SNDNAME_6_9)
        ' &HD39360 to &HD3936C is 12, matching the three Choir C instrument names.
        RomAddressSampleNamesDict.Add(&HD3936C, SNDNAME_6_10)
        RomAddressSampleNamesDict.Add(&HD3E816, SNDNAME_7_1)
        ' Collection 7's steps of 4, 8, 12, 4, 8 and 8 match its instrument groups of 1, 2, 3, 1,
        ' 2 and 2.
        RomAddressSampleNamesDict.Add(&HD3E81A, SNDNAME_7_2)
        RomAddressSampleNamesDict.Add(&HD3E822, SNDNAME_7_3)
        RomAddressSampleNamesDict.Add(&HD3E82E, SNDNAME_7_4)
        RomAddressSampleNamesDict.Add(&HD3E832, SNDNAME_7_5)
        RomAddressSampleNamesDict.Add(&HD3E83A, SNDNAME_7_6)
        RomAddressSampleNamesDict.Add(&HD3E842, SNDNAME_7_7)
        RomAddressSampleNamesDict.Add(&HD4B870, SNDNAME_8_1)
        RomAddressSampleNamesDict.Add(&HD4B87C, SNDNAME_8_2)
        RomAddressSampleNamesDict.Add(&HD4B888, SNDNAME_8_3)
        RomAddressSampleNamesDict.Add(&HD4B88C, SNDNAME_8_4)
        ' &HD4B88C to &HD4B89C is 16, matching the four Churning entries. The steps of 12 around
        ' it match Choir A, String Ensemble A and Roar, with three entries each.
        RomAddressSampleNamesDict.Add(&HD4B89C, SNDNAME_8_5)
        RomAddressSampleNamesDict.Add(&HD4B8A8, SNDNAME_8_6)
        RomAddressSampleNamesDict.Add(&HD4F424, SNDNAME_9_1)
        RomAddressSampleNamesDict.Add(&HD4F428, SNDNAME_9_2)
        RomAddressSampleNamesDict.Add(&HD4F42C, SNDNAME_9_3)
        ' &HD4F42C to &HD4F43C is 16, matching the four Brass B names. The 12 after it matches the
        ' three Choir A names.
        RomAddressSampleNamesDict.Add(&HD4F43C, SNDNAME_9_4)
        RomAddressSampleNamesDict.Add(&HD4F448, SNDNAME_9_5)
        RomAddressSampleNamesDict.Add(&HD4F44C, SNDNAME_9_6)
        RomAddressSampleNamesDict.Add(&HD4F450, SNDNAME_9_7)
        RomAddressSampleNamesDict.Add(&HD4F45C, SNDNAME_9_8)
        RomAddressSampleNamesDict.Add(&HD5C848, SNDNAME_10_1)
        RomAddressSampleNamesDict.Add(&HD5C850, SNDNAME_10_2)
        RomAddressSampleNamesDict.Add(&HD5C854, SNDNAME_10_3)
        ' The key is registered even though its value is empty, so any second Add of &HD5C858
        ' throws. A real name for this address has to replace this entry rather than be added
        ' beside it. The step out of it, to &HD5C85C, is 4, matching the single INSNAME_10_5.
        RomAddressSampleNamesDict.Add(&HD5C858, SNDNAME_10_4)
        RomAddressSampleNamesDict.Add(&HD5C85C, SNDNAME_10_5)
        RomAddressSampleNamesDict.Add(&HD5C864, SNDNAME_10_6)
        RomAddressSampleNamesDict.Add(&HD5C868, SNDNAME_10_7)
        ' &HD5C868 to &HD5C87C is &H14 (20), matching the five Metroid Chirp B names of collection
        ' 10.
        RomAddressSampleNamesDict.Add(&HD5C87C, SNDNAME_10_8)
        RomAddressSampleNamesDict.Add(&HD698BB, SNDNAME_11_1)
        RomAddressSampleNamesDict.Add(&HD698BF, SNDNAME_11_2)
        RomAddressSampleNamesDict.Add(&HD698C7, SNDNAME_11_3)
        RomAddressSampleNamesDict.Add(&HD698CB, SNDNAME_11_4)
        ' &HD698CB to &HD698E7 is &H1C (28), matching the seven Metroid Chirp C names.
        RomAddressSampleNamesDict.Add(&HD698E7, SNDNAME_11_5)
        RomAddressSampleNamesDict.Add(&HD698EB, SNDNAME_11_6)
        RomAddressSampleNamesDict.Add(&HD698EF, SNDNAME_11_7)
        RomAddressSampleNamesDict.Add(&HD698F3, SNDNAME_11_8)
        RomAddressSampleNamesDict.Add(&HD6EFA1, SNDNAME_12_1)
        RomAddressSampleNamesDict.Add(&HD6EFA5, SNDNAME_12_2)
        RomAddressSampleNamesDict.Add(&HD6EFA9, SNDNAME_12_3)
        RomAddressSampleNamesDict.Add(&HD6EFAD, SNDNAME_12_4)
        ' &HD6EFAD to &HD6EFD1 is &H24 (36), matching the nine Metroid Chirp B names.
        RomAddressSampleNamesDict.Add(&HD6EFD1, SNDNAME_12_5)
        RomAddressSampleNamesDict.Add(&HD6EFD5, SNDNAME_12_6)
        RomAddressSampleNamesDict.Add(&HD7BF77, SNDNAME_13_1)
        RomAddressSampleNamesDict.Add(&HD7BF7B, SNDNAME_13_2)
        RomAddressSampleNamesDict.Add(&HD7BF7F, SNDNAME_13_3)
        RomAddressSampleNamesDict.Add(&HD7BF87, SNDNAME_13_4)
        RomAddressSampleNamesDict.Add(&HD7BF8B, SNDNAME_13_5)
        RomAddressSampleNamesDict.Add(&HD7BF8F, SNDNAME_13_6)
        RomAddressSampleNamesDict.Add(&HD7BF93, SNDNAME_13_7)
        ' &HD7BF93 to &HD7BFAB is &H18 (24), matching the six Metroid Chirp C names of collection
        ' 13.
        RomAddressSampleNamesDict.Add(&HD7BFAB, SNDNAME_13_8)
        ' Collection 14 shows how wide a gap can be: &HD899CA to &HD899EE is &H24 (36).
        RomAddressSampleNamesDict.Add(&HD899B6, SNDNAME_14_1)
        RomAddressSampleNamesDict.Add(&HD899BA, SNDNAME_14_2)
        RomAddressSampleNamesDict.Add(&HD899BE, SNDNAME_14_3)
        RomAddressSampleNamesDict.Add(&HD899C2, SNDNAME_14_4)
        RomAddressSampleNamesDict.Add(&HD899CA, SNDNAME_14_5)
        ' That gap of 36 matches the nine Boss Damage B names, INSNAME_14_6 to INSNAME_14_14.
        RomAddressSampleNamesDict.Add(&HD899EE, SNDNAME_14_6)
        RomAddressSampleNamesDict.Add(&HD8EA8F, SNDNAME_15_1)
        RomAddressSampleNamesDict.Add(&HD8EA93, SNDNAME_15_2)
        RomAddressSampleNamesDict.Add(&HD8EA97, SNDNAME_15_3)
        RomAddressSampleNamesDict.Add(&HD8EA9B, SNDNAME_15_4)
        ' &HD8EA9B to &HD8EAC3 is &H28 (40), matching the ten Weird FX names.
        RomAddressSampleNamesDict.Add(&HD8EAC3, SNDNAME_15_5)
        RomAddressSampleNamesDict.Add(&HD8EAC7, SNDNAME_15_6)
        ' Collections 16 to 18 have only single-entry groups before their last sample, so their
        ' samples step by 4 throughout.
        RomAddressSampleNamesDict.Add(&HD9B67F, SNDNAME_16_1)
        RomAddressSampleNamesDict.Add(&HD9B683, SNDNAME_16_2)
        RomAddressSampleNamesDict.Add(&HD9B687, SNDNAME_16_3)
        RomAddressSampleNamesDict.Add(&HD9F5E1, SNDNAME_17_1)
        RomAddressSampleNamesDict.Add(&HD9F5E5, SNDNAME_17_2)
        RomAddressSampleNamesDict.Add(&HD9F5E9, SNDNAME_17_3)
        RomAddressSampleNamesDict.Add(&HD9F5ED, SNDNAME_17_4)
        RomAddressSampleNamesDict.Add(&HD9F5F1, SNDNAME_17_5)
        RomAddressSampleNamesDict.Add(&HD9F5F5, SNDNAME_17_6)
        RomAddressSampleNamesDict.Add(&HDAB654, SNDNAME_18_1)
        RomAddressSampleNamesDict.Add(&HDAB658, SNDNAME_18_2)
        RomAddressSampleNamesDict.Add(&HDAB65C, SNDNAME_18_3)
        RomAddressSampleNamesDict.Add(&HDAD63F, SNDNAME_19_1)
        RomAddressSampleNamesDict.Add(&HDAD647, SNDNAME_19_2)
        RomAddressSampleNamesDict.Add(&HDAD64F, SNDNAME_19_3)
        ' As with &HD5C858, an empty value takes this address, so a second Add for it throws. The
        ' step into it, &HDAD64F to &HDAD65F, is 16 for the four Timpani A names. The step out, to
        ' &HDAD667, is 8, matching the two "Instrument" names.
        RomAddressSampleNamesDict.Add(&HDAD65F, SNDNAME_19_4)
        RomAddressSampleNamesDict.Add(&HDAD667, SNDNAME_19_5)
        RomAddressSampleNamesDict.Add(&HDAD66B, SNDNAME_19_6)
        RomAddressSampleNamesDict.Add(&HDAD673, SNDNAME_19_7)
        ' Collection 20 opens with a &H30 (48) gap, &HDBA413 to &HDBA443, then steps by 4.
        RomAddressSampleNamesDict.Add(&HDBA413, SNDNAME_20_1)
        ' The gap of 48 matches the twelve Grunt B names.
        RomAddressSampleNamesDict.Add(&HDBA443, SNDNAME_20_2)
        RomAddressSampleNamesDict.Add(&HDBA447, SNDNAME_20_3)
        RomAddressSampleNamesDict.Add(&HDBA44B, SNDNAME_20_4)
        ' Collection 21's two steps of 8 leave Strings B and Timpani C, each with two instrument
        ' names; the other steps are 4.
        RomAddressSampleNamesDict.Add(&HDBDF53, SNDNAME_21_1)
        RomAddressSampleNamesDict.Add(&HDBDF5B, SNDNAME_21_2)
        RomAddressSampleNamesDict.Add(&HDBDF5F, SNDNAME_21_3)
        RomAddressSampleNamesDict.Add(&HDBDF63, SNDNAME_21_4)
        RomAddressSampleNamesDict.Add(&HDBDF67, SNDNAME_21_5)
        RomAddressSampleNamesDict.Add(&HDBDF6F, SNDNAME_21_6)
        RomAddressSampleNamesDict.Add(&HDBDF73, SNDNAME_21_7)
        RomAddressSampleNamesDict.Add(&HDBDF77, SNDNAME_21_8)
        RomAddressSampleNamesDict.Add(&HDCAF70, SNDNAME_22_1)
        RomAddressSampleNamesDict.Add(&HDCAF74, SNDNAME_22_2)
        RomAddressSampleNamesDict.Add(&HDCFACB, SNDNAME_23_1)
        RomAddressSampleNamesDict.Add(&HDCFACF, SNDNAME_23_2)
        ' &HDDB114 to &HDDB11C is 8 for the two Synth Bass B names. &HDDB11C to &HDDB134 is &H18
        ' (24), matching the six Metroid Chirp A names.
        RomAddressSampleNamesDict.Add(&HDDB108, SNDNAME_24_1)
        RomAddressSampleNamesDict.Add(&HDDB10C, SNDNAME_24_2)
        RomAddressSampleNamesDict.Add(&HDDB110, SNDNAME_24_3)
        RomAddressSampleNamesDict.Add(&HDDB114, SNDNAME_24_4)
        RomAddressSampleNamesDict.Add(&HDDB11C, SNDNAME_24_5)
        RomAddressSampleNamesDict.Add(&HDDB134, SNDNAME_24_6)
        ' The first sample, &HDE81C5, is 4 past &HDE81C1 for COLNAME_25. The last step, &HDE81D1
        ' to &HDE81F9, is &H28 (40).
        RomAddressSampleNamesDict.Add(&HDE81C5, SNDNAME_25_1)
        ' The step of &H28 up to &HDE81F9 matches the ten MB Damage B names. SNDNAME_25_5 is the
        ' last sample of the last collection, so no following address shows its group size; only
        ' INSNAME_25_14 shares its base name.
        RomAddressSampleNamesDict.Add(&HDE81C9, SNDNAME_25_2)
        RomAddressSampleNamesDict.Add(&HDE81CD, SNDNAME_25_3)
        RomAddressSampleNamesDict.Add(&HDE81D1, SNDNAME_25_4)
        ' This is the last sample Add. An exception from any Add, this one included, leaves Sub
        ' New before the sheet table below is created.
        RomAddressSampleNamesDict.Add(&HDE81F9, SNDNAME_25_5)
#End Region

        ' Because this table exists, GetKnownSheetName does not throw NullReferenceException. With
        ' no entries it never finds a name.
        RomAddressSheetNamesDict = New Dictionary(Of UInt32, String)
    End Sub
End Module
End Namespace
