// Page script of the enrolment steps: error messages, the chosen course's options and the
// chosen formula's number of instalments.
var DI = {
    nomMen: 0,
    error: {
        // Shows the title and each message, and marks the field that each message names.
        read: function (messages, title) {
            var box = document.getElementById('di-errors'), list = document.createElement('ul');
            box.innerHTML = '';
            box.appendChild(document.createElement('h4')).textContent = title;
            for (var i = 0; i < messages.length; i++) {
                var name = messages[i].FieldName;
                if (messages[i].Description) list.appendChild(document.createElement('li')).textContent = messages[i].Description;
                var field = document.querySelector('[id="' + name + '"],[id$="_' + name + '"]');
                if (field) field.className += ' error';
            }
            box.appendChild(list);
            box.style.display = 'block';
        }
    },
    // Shows the options block of the chosen course and hides the others.
    options: function (fmt) {
        var blocks = document.querySelectorAll('.options');
        for (var i = 0; i < blocks.length; i++) blocks[i].style.display = blocks[i].id === 'Options_' + fmt ? 'block' : 'none';
    }
};
document.addEventListener('change', function (e) {
    if (e.target.className.indexOf('forfinRad') >= 0) DI.nomMen = parseInt(e.target.getAttribute('rel'), 10);
});
